using System;
using System.Collections.Generic;
using System.Collections;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.Logging;


namespace Bentley.RalmeNo.GeometryModel
	{
	/// <summary>
	/// Profile transition rule class.
	/// </summary>
	public abstract class ProfileTransitionRule : BaseProfileEntityRule, IBackAndAheadElementsRule
		{
		internal class Logger
			{
			private static ILogger s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("Bentley.RalmeNo.GeometryModel.ProfileTransitionRule");
			public static ILogger Log
				{
				get
					{
					return s_logger;
					}
				}
			}
		#region Local Objects

		/// <summary>
		/// Accessor facility.
		/// </summary>
		class Accessor : TransitionInstanceAccessor
			{
			private ProfileTransitionRule m_rule;
			public Accessor(ProfileTransitionRule rule)
				{
				m_rule = rule;
				}

			public override IObjectHolder BackExtenOrTrimfInfoHolder
				{
				get
					{
					return m_rule.m_backExtenOrTrimfInfoHolder;
					}
				set
					{
					m_rule.m_backExtenOrTrimfInfoHolder = value;
					}
				}

			public override IObjectHolder AheadExtenOrTrimfInfoHolder
				{
				get
					{
					return m_rule.m_aheadExtenOrTrimfInfoHolder;
					}
				set
					{
					m_rule.m_aheadExtenOrTrimfInfoHolder = value;
					}
				}
			public override OptionEntry<TransitionExtendOrTrimElementOption> TruncateOption
				{
				get
					{
					return m_rule.m_truncateOption;
					}
				set
					{
					m_rule.m_truncateOption = value;
					}
				}
			}
		/// <summary>
		/// Component Entry
		/// </summary>
		private enum EntryTag : int
			{
			/// <summary>
			/// The backward offset of the transition.
			/// </summary>
			BackOffset = 1,
			/// <summary>
			/// The ahead offset of the transition.
			/// </summary>
			AheadOffset = 2,
			/// <summary>
			/// The back transition element entry.
			/// </summary>
			BackTransitionEntry = 3,
			/// <summary>
			/// The ahead transition element entry.
			/// </summary>
			AheadTransitionEntry = 4,
			/// <summary>
			/// The back transition radius entry.
			/// </summary>
			BackTransitionRadius = 5,
			/// <summary>
			/// The ahead transition radius entry.
			/// </summary>
			AheadTransitionRadius = 6,
			/// <summary>
			/// The back component snap point.
			/// </summary>
			BackComponentSnapPoint = 10,
			/// <summary>
			/// The ahead component snap point.
			/// </summary>
			AheadComponentSnapPoint = 11
			}

		/// <summary>
		/// Target element
		/// </summary>
		private enum TargetTag : int
			{
			/// <summary>
			/// The back element
			/// </summary>
			BackConstrainedPoint = 1,
			/// <summary>
			/// The ahead element.
			/// </summary>
			AheadConstrainedPoint = 2
			}
		#endregion
		#region Private Members

		[DoNotCopy]
		TransitionExtendOrTrimHelper m_extendOrTrimHelper;
		OptionEntry<TransitionDefinitionMethod>  m_backTransitionDefinition = new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None);
		OptionEntry<TransitionDefinitionMethod>  m_aheadTransitionDefinition = new OptionEntry<TransitionDefinitionMethod>(TransitionDefinitionMethod.None);
		IObjectHolder m_backExtenOrTrimfInfoHolder = new ObjectHolder();
		IObjectHolder m_aheadExtenOrTrimfInfoHolder = new ObjectHolder();
		OptionEntry<TransitionExtendOrTrimElementOption>  m_truncateOption = new OptionEntry<TransitionExtendOrTrimElementOption>(TransitionExtendOrTrimElementOption.None);
		#endregion
		#region Constructors and Creation
		internal ProfileTransitionRule()
			{
			// This constructor sets up only the helper, and the remaining state keeps the field
			// defaults.
			m_extendOrTrimHelper = new TransitionExtendOrTrimHelper(new Accessor(this));
			}

		/// <summary>
		/// Base constructor.
		/// </summary>
		/// <param name="civilModel">Model</param>
		/// <param name="backElementReference"></param>
		/// <param name="backOffset"></param>
		/// <param name="backTransitionDefinition"></param>
		/// <param name="aheadElementReference"></param>
		/// <param name="aheadOffset"></param>
		/// <param name="aheadTransitionDefinition"></param>
		/// <param name="truncateOption"></param>
		/// <param name="constrainedPointEntity2dFactory"></param>
		public ProfileTransitionRule(CivilModel civilModel,
		                      LinearEntity2d backElementReference,
		                      DeltaZEntry backOffset,
		                      TransitionDefinition backTransitionDefinition,							   
		                      LinearEntity2d aheadElementReference,
		                      DeltaZEntry aheadOffset,
							  TransitionDefinition aheadTransitionDefinition,
							  OptionEntry<TransitionExtendOrTrimElementOption>  truncateOption,
							  IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
			: base(civilModel)
			{
			// Both constrained points are always created, even for a null reference, so the
			// element getters can return null without the point itself being missing.
			constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.BackConstrainedPoint, this, backElementReference, new DPoint3d(), true);
			constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.AheadConstrainedPoint, this, aheadElementReference, new DPoint3d(), true);

			// Optional pieces are skipped on null. The offsets, however, must be present before
			// BackProfileElement or AheadProfileElement is read.
			if (backOffset != null)
				AddEntry((uint)EntryTag.BackOffset, backOffset.ShallowCopy());
			if (aheadOffset != null)
				AddEntry((uint)EntryTag.AheadOffset, aheadOffset.ShallowCopy());
			if (backTransitionDefinition!=null)
				SetBackTransitionDefinition(backTransitionDefinition);
			if (aheadTransitionDefinition!=null)
				SetAheadTransitionDefinition(aheadTransitionDefinition);
			if (truncateOption != null)
				m_truncateOption = truncateOption;

			// The helper reaches the holders and truncate option of this rule through the
			// Accessor, so these fields must be set before it is created.
			m_extendOrTrimHelper = new TransitionExtendOrTrimHelper(new Accessor(this));
			}
		#endregion

		#region Accessor

		/// <summary>
		/// Gets the back element.
		/// </summary>
		public LinearEntity2d BackElement
			{
			get
				{
				return BackElementConstrainedPoint?.BaseElement;
				}
			}

		/// <summary>
		/// Gets the ahead element.
		/// </summary>
		public LinearEntity2d AheadElement
			{
			get
				{
				return AheadElementConstrainedPoint?.BaseElement;
				}
			}

		/// <summary>
		/// Gets the back constrained point.
		/// </summary>
		public ConstrainedPointEntity2d BackElementConstrainedPoint
			{
			get
				{
				return GetContrainedPoint((int)TargetTag.BackConstrainedPoint);
				}
			}

		/// <summary>
		/// Gets the ahead constrained point.
		/// </summary>
		public ConstrainedPointEntity2d AheadElementConstrainedPoint
			{
			get
				{
				return GetContrainedPoint((int)TargetTag.AheadConstrainedPoint);
				}
			}

		/// <summary>
		/// Gets the back offset.
		/// </summary>
		public DeltaZEntry BackOffset
			{
			get
				{
				return (DeltaZEntry)GetEntry((uint)EntryTag.BackOffset);
				}
			}

		/// <summary>
		/// Gets The ahead offset.
		/// </summary>
		public DeltaZEntry AheadOffset
			{
			get
				{
				return (DeltaZEntry)GetEntry((uint)EntryTag.AheadOffset);
				}
			}

		/// <summary>
		/// Sets the ahead offset.
		/// </summary>
		/// <param name="aheadOffset"></param>
		public void SetAheadOffset(DeltaZEntry aheadOffset)
			{
			// A copy is added when no entry exists and replaces the entry only when a different
			// object is passed. A null argument fails here.
			if(GetEntry((uint)EntryTag.AheadOffset)==null)
				AddEntry((uint)EntryTag.AheadOffset, aheadOffset.ShallowCopy());
			else
				{
				if(AheadOffset!=aheadOffset)
					ReplaceEntry((uint)EntryTag.AheadOffset, AheadOffset, aheadOffset.ShallowCopy());
				}
			}

		/// <summary>
		/// Sets the back offset.
		/// </summary>
		/// <param name="backOffset"></param>
		public void SetBackOffset(DeltaZEntry backOffset)
			{
			// A copy is added when no entry exists and replaces the entry only when a different
			// object is passed. A null argument fails here.
			if (GetEntry((uint)EntryTag.BackOffset) == null)
				AddEntry((uint)EntryTag.BackOffset, backOffset.ShallowCopy());
			else
				{
				if (this.BackOffset != backOffset)
					ReplaceEntry((uint)EntryTag.BackOffset, BackOffset, backOffset.ShallowCopy());
				}
			}

		/// <summary>
		/// Gets the back transition entry.
		/// </summary>
		public Entry BackTransitionEntry
			{
			get
				{
				return GetEntry((uint)EntryTag.BackTransitionEntry);
				}
			}

		/// <summary>
		/// Gets the back transition radius.
		/// </summary>
		public RadiusEntry BackTransitionRadius
			{
			get
				{
				return (RadiusEntry)GetEntry((uint)EntryTag.BackTransitionRadius);
				}
			}

		/// <summary>
		/// Gets the ahead transition radius.
		/// </summary>
		public RadiusEntry AheadTransitionRadius
			{
			get
				{
				return (RadiusEntry)GetEntry((uint)EntryTag.AheadTransitionRadius);
				}
			}

		/// <summary>
		/// Gets the ahead transition entry.
		/// </summary>
		public Entry AheadTransitionEntry
			{
			get
				{
				return GetEntry((uint)EntryTag.AheadTransitionEntry);
				}
			}

		/// <summary>
		/// Gets or sets the back transition definition method.
		/// </summary>
		public OptionEntry<TransitionDefinitionMethod> BackTransitionDefinitionMethod
			{
			get
				{
				return m_backTransitionDefinition;
				}
			set
				{
				m_backTransitionDefinition = value;
				}
			}

		/// <summary>
		/// Gets or sets the ahead transition definition method.
		/// </summary>
		public OptionEntry<TransitionDefinitionMethod> AheadTransitionDefinitionMethod
			{
			get
				{
				return m_aheadTransitionDefinition;
				}
			set
				{
				m_aheadTransitionDefinition = value;
				}
			}

		/// <summary>
		/// Gets the flag for indicating if the back element is truncated.
		/// </summary>
		public BoolEntry isExtendOrTrimBackElement
			{
			get
				{
				// A new BoolEntry snapshot is built on every read, so changes to it do not reach
				// the helper.
				return new BoolEntry(this.m_extendOrTrimHelper.IsExtendOrTrimBackElement);
				}
			}

		/// <summary>
		/// Gets the flag for ndicating if the ahead element is truncated.
		/// </summary>
		public BoolEntry isExtendOrTrimAheadElement
			{
			get
				{
				return new BoolEntry(this.m_extendOrTrimHelper.IsExtendOrTrimAheadElement);
				}
			}

		/// <summary>
		/// The truncate option is kept by the helper through the Accessor, which backs it with the
		/// m_truncateOption field.
		/// </summary>
		public OptionEntry<TransitionExtendOrTrimElementOption> TruncateOption
			{
			get
				{
				return this.m_extendOrTrimHelper.TruncateOption;
				}
			set
				{ 
				this.m_extendOrTrimHelper.TruncateOption = value;
				}
			}



		internal PointEntry BackComponentSnapPoint
			{
			get
				{
				return GetEntry((uint)EntryTag.BackComponentSnapPoint) as PointEntry;
				}
			}

		internal PointEntry AheadComponentSnapPoint
			{
			get
				{
				return GetEntry((uint)EntryTag.AheadComponentSnapPoint) as PointEntry;
				}
			}

		internal ExtendType AheadExtendType
			{
			get
				{
				return m_extendOrTrimHelper.AheadExtendType;
				}
			set
				{
				this.m_extendOrTrimHelper.AheadExtendType = value;
				}
			}
		internal ExtendType BackExtendType
			{
			get
				{
				return m_extendOrTrimHelper.BackExtendType;
				}
			set
				{
				this.m_extendOrTrimHelper.BackExtendType = value;
				}
			}

		internal IntervalMarkerDefinitionRuleInterest BackIntervalMarkerDefinitionRuleInterest
			{
			get
				{
				return m_extendOrTrimHelper.BackIntervalMarkerDefinitionRuleInterest;
				}
			}
		internal IntervalMarkerDefinitionRuleInterest AheadIntervalMarkerDefinitionRuleInterest
			{
			get
				{
				return m_extendOrTrimHelper.AheadIntervalMarkerDefinitionRuleInterest;
				}
			}


		/// <summary>
		/// Gets the back interval.
		/// </summary>
		protected ProfileEntity BackElementFirstInterval
			{
			get
				{
				LinearEntity2d backElement = this.BackElement;
				// The first interval is returned, or null when there is no back element, it has no
				// intervals, or the interval is not a ProfileEntity.
				return (backElement != null && backElement.IntervalsCount > 0) ? backElement.GetIntervalAt(0) as ProfileEntity : null;
				}
			}

		/// <summary>
		/// Get the profile element of the back element.
		/// Could be offset.
		/// </summary>
		internal LinearElement BackProfileElement
			{
			get
				{
				if (BackElement == null)
					{return null;}
				LinearElement backLinearElement = BackElement.BaseGeometry;
				// A snap point only matters when the back geometry is a ProfileComplex. It then
				// picks the segment by SegmentTag and, for a nested complex, the sub-element by
				// SegmentIndex.
				if (BackComponentSnapPoint != null && backLinearElement is ProfileComplex)
					{
					Pnt2dToLinElemPositionRule backRef = BackComponentSnapPoint.PointElement.GeometricRule as Pnt2dToLinElemPositionRule;
					if (backRef != null)
						{
						backLinearElement = BackElement.GetGeometry(backRef.SegmentTag) as ProfileElement;
						ProfileComplex backComp = backLinearElement as ProfileComplex;
						if (backComp != null)
							{
							ProfileElement[] backElements = backComp.GetSubProfileElements();
							// An index beyond the last sub-element gives null, and the property
							// then returns null.
							if (backRef.SegmentIndex <= backElements.GetUpperBound(0))
								backLinearElement = backElements[backRef.SegmentIndex];
							else
								backLinearElement = null;
							}
						}
					}
				
				// This holds when no snap point picked a segment; the controller then supplies the
				// end part of the back geometry.
				if (backLinearElement == BackElement.BaseGeometry)
					backLinearElement = ProfileCurveBetweenElementsRuleController.GetBackGeometryEnd(BackElement);
				
				if (backLinearElement != null)
					{
					ProfileElement backProfileElement = backLinearElement as ProfileElement;
					// The offset is applied only for a nonzero value. BackOffset is read without a
					// null check, so this path needs the BackOffset entry to exist.
					if (backProfileElement != null && BackOffset.Value != 0.0)
						backLinearElement = backProfileElement.GetOffsetProfile(BackOffset.Value);
					}
				return backLinearElement;
				}
			}

		/// <summary>
		/// Get the profile element of the ahead element.
		/// Could be offset.
		/// </summary>
		internal LinearElement AheadProfileElement
			{
			get
				{
				if (AheadElement == null)
					return null;
				LinearElement aheadLinearElement = AheadElement.BaseGeometry;
				// A snap point only matters when the ahead geometry is a ProfileComplex. It then
				// picks the segment by SegmentTag and, for a nested complex, the sub-element by
				// SegmentIndex.
				if (AheadComponentSnapPoint != null && aheadLinearElement is ProfileComplex)
					{
					Pnt2dToLinElemPositionRule aheadRef = AheadComponentSnapPoint.PointElement.GeometricRule as Pnt2dToLinElemPositionRule;
					if (aheadRef != null)
						{
						aheadLinearElement = AheadElement.GetGeometry(aheadRef.SegmentTag) as ProfileElement;
						ProfileComplex ahdComp = aheadLinearElement as ProfileComplex;
						if (ahdComp != null)
							{
							ProfileElement[] aheadElements = ahdComp.GetSubProfileElements();
							// An index beyond the last sub-element gives null, and the property
							// then returns null.
							if (aheadRef.SegmentIndex <= aheadElements.GetUpperBound(0))
								aheadLinearElement = aheadElements[aheadRef.SegmentIndex];
							else
								aheadLinearElement = null;
							}
						}
					}
				
				// This holds when no snap point picked a segment; the controller then supplies the
				// start part of the ahead geometry.
				if (aheadLinearElement == AheadElement.BaseGeometry)
					aheadLinearElement = ProfileCurveBetweenElementsRuleController.GetAheadGeometryStart(AheadElement);
			
				if (aheadLinearElement != null)
					{
					ProfileElement aheadProfileElement = aheadLinearElement as ProfileElement;
					// The offset is applied only for a nonzero value. AheadOffset is read without
					// a null check, so this path needs the AheadOffset entry to exist.
					if (aheadProfileElement != null && AheadOffset.Value != 0.0)
						aheadLinearElement = aheadProfileElement.GetOffsetProfile(AheadOffset.Value);
					}
				return aheadLinearElement;
				}
			}

		/// <inheritdoc/>
		internal IObjectHolder BackIntervalMarkerDefinitionHolder
			{
			get
				{
				return this.m_extendOrTrimHelper.BackIntervalMarkerDefinitionHolder;
				}
			set
				{
				this.m_extendOrTrimHelper.BackIntervalMarkerDefinitionHolder = value;
				}
			}
		/// <inheritdoc/>
		internal IObjectHolder AheadIntervalMarkerDefinitionHolder
			{
			get
				{
				return this.m_extendOrTrimHelper.AheadIntervalMarkerDefinitionHolder;
				}
			set
				{
				this.m_extendOrTrimHelper.AheadIntervalMarkerDefinitionHolder = value;
				}
			}

		/// <summary>
		/// Gets a value indicating if rule is reversed.
		/// </summary>
		public virtual bool IsReversed
			{
			get
				{
				return false;
				}
			}

		internal void SetBackComponentSnapPoint(PointEntry point)
			{
			Entry backPointEntry = GetEntry((uint) EntryTag.BackComponentSnapPoint);
			// No entry and a point adds a copy, an entry and null removes it, and a different
			// point replaces it. When both are null nothing happens.
			if (backPointEntry == null && point != null)
				{
				PointEntry newPoint = point.ShallowCopy() as PointEntry;
				AddEntry((uint) EntryTag.BackComponentSnapPoint, newPoint);
				}
			else if (backPointEntry != null && point == null)
				{
				RemoveEntry((uint) EntryTag.BackComponentSnapPoint, backPointEntry);
				}
			else if (backPointEntry != null && point != null && this.BackComponentSnapPoint!=point)
				{
				PointEntry newPoint = point.ShallowCopy() as PointEntry;
				ReplaceEntry((uint) EntryTag.BackComponentSnapPoint, BackComponentSnapPoint, newPoint);
				}
			}

		internal void SetAheadComponentSnapPoint(PointEntry point)
			{
			Entry aheadPointEntry = GetEntry((uint) EntryTag.AheadComponentSnapPoint);
			// No entry and a point adds a copy, an entry and null removes it, and a different
			// point replaces it. When both are null nothing happens.
			if (aheadPointEntry == null && point != null)
				{
				PointEntry newPoint = point.ShallowCopy() as PointEntry;
				AddEntry((uint) EntryTag.AheadComponentSnapPoint, newPoint);
				}
			else if (aheadPointEntry != null && point == null)
				{
				RemoveEntry((uint) EntryTag.AheadComponentSnapPoint, aheadPointEntry);
				}
			else if (aheadPointEntry != null && point != null && this.AheadComponentSnapPoint!=point)
				{
				PointEntry newPoint = point.ShallowCopy() as PointEntry;
				ReplaceEntry((uint) EntryTag.AheadComponentSnapPoint, AheadComponentSnapPoint, newPoint);
				}
			}
		#endregion
		#region Public API

		/// <summary>
		/// Sets truncatedOption.
		/// </summary>
		/// <param name="truncateOption"></param>
		public void SetTruncateOption(OptionEntry<TransitionExtendOrTrimElementOption>  truncateOption)
			{
			m_extendOrTrimHelper.SetTruncateOption(truncateOption);
			}

		/// <summary>
		/// Sets the back extend or trim rule.
		/// </summary>
		public IntervalDefinitionRule SetBackElementExtendOrTrimRule(bool isTrimmed)
			{
			return this.m_extendOrTrimHelper.SetBackElementExtendOrTrimRule(this.CivilModel, isTrimmed, this.TargetProfileEntity, this.BackElement, true);
			}
		/// <summary>
		/// Sets the back element interval marker defintion as intervalDefinitionRule.
		/// </summary>
		public IntervalDefinitionRule SetBackElementExtendOrTrimRule()
			{
			// The helper's current back flag is passed in, so the rule is rebuilt with the state
			// it already has.
			return this.m_extendOrTrimHelper.SetBackElementExtendOrTrimRule(this.CivilModel, this.m_extendOrTrimHelper.IsExtendOrTrimBackElement, this.TargetProfileEntity, this.BackElement, true);
			}

		/// <summary>
		/// Forces the back extend or trim rule.
		/// </summary>
		public IntervalDefinitionRule ForceBackElementExtendOrTrimRule()
			{
			return this.m_extendOrTrimHelper.ForceBackElementExtendOrTrimRule(this.CivilModel, this.TargetProfileEntity, this.BackElement);
			}


		/// <summary>
		/// Sets the ahead extend or trim rule.
		/// </summary>
		public IntervalDefinitionRule SetAheadElementExtendOrTrimRule(bool isTrimmed)
			{
			return this.m_extendOrTrimHelper.SetAheadElementExtendOrTrimRule(this.CivilModel, isTrimmed, this.TargetProfileEntity, this.AheadElement, true);
			}
		/// <summary>
		/// Sets the ahead element interval marker definition as IntervalDefinitionRule.
		/// </summary>
		public IntervalDefinitionRule SetAheadElementExtendOrTrimRule()
			{
			// The helper's current ahead flag is passed in, so the rule is rebuilt with the state
			// it already has.
			return this.m_extendOrTrimHelper.SetAheadElementExtendOrTrimRule(this.CivilModel, this.m_extendOrTrimHelper.IsExtendOrTrimAheadElement, this.TargetProfileEntity, this.AheadElement, true);
			}

		/// <summary>
		/// Forces the ahead extend or trim rule.
		/// </summary>
		public IntervalDefinitionRule ForceAheadElementExtendOrTrimRule()
			{
			return this.m_extendOrTrimHelper.ForceAheadElementExtendOrTrimRule(this.CivilModel, this.TargetProfileEntity, this.AheadElement);
			}

		/// <summary>
		/// Sets the back element.
		/// </summary>
		public void SetBackElement(LinearEntity2d newBackElement)
			{
			// Nothing happens when the element is already the base element. Otherwise the
			// constrained point for this tag is created again on the new element through the
			// factory of its 2D space. It stays unchanged when the space is not a TwoDSpace.
			if (this.BackElementConstrainedPoint.BaseElement == newBackElement)
				return;

			TwoDSpace space = this.BackElementConstrainedPoint.GeometricSpace as TwoDSpace;
			if (space != null)
				space.GetConstrainedPointEntity2dFactory().CreateConstrainedPointEntity2d((int)TargetTag.BackConstrainedPoint, this, newBackElement, new DPoint3d(), true);
			}

		/// <summary>
		/// Sets the ahead element.
		/// </summary>
		public void SetAheadElement(LinearEntity2d newAheadElement)
			{
			// Nothing happens when the element is already the base element. Otherwise the
			// constrained point for this tag is created again on the new element through the
			// factory of its 2D space. It stays unchanged when the space is not a TwoDSpace.
			if (this.AheadElementConstrainedPoint.BaseElement == newAheadElement)
				return;
			TwoDSpace space = this.AheadElementConstrainedPoint.GeometricSpace as TwoDSpace;
			if (space != null)
				space.GetConstrainedPointEntity2dFactory().CreateConstrainedPointEntity2d((int)TargetTag.AheadConstrainedPoint, this, newAheadElement, new DPoint3d(), true);
			}

		/// <summary>
		/// Sets the back transition definition.
		/// </summary>
		/// <param name="transitionDefinition">TransitionDefinition to be set.</param>
		public void SetBackTransitionDefinition(TransitionDefinition transitionDefinition)
			{
			// The transition entry is stored for every method except None. A radius entry is kept
			// only for CurveDeflection, CurveLength and CurveDeltaR, and is removed for any other
			// method.
			if (transitionDefinition.DefinitionMethod != TransitionDefinitionMethod.None)
				{
				if (this.BackTransitionEntry == null)
					AddEntry((uint)EntryTag.BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());
				else if (this.BackTransitionEntry != transitionDefinition.Entry)
					ReplaceEntry((uint)EntryTag.BackTransitionEntry, BackTransitionEntry, transitionDefinition.Entry.ShallowCopy());

				if (transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeflection ||
						transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveLength ||
						transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeltaR)
					{
					if (this.BackTransitionRadius == null)
						AddEntry((uint)EntryTag.BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
					else if (this.BackTransitionRadius != transitionDefinition.RadiusEntry)
						ReplaceEntry((uint)EntryTag.BackTransitionRadius, BackTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
					}
				else if (this.BackTransitionRadius != null)
					RemoveEntry((uint)EntryTag.BackTransitionRadius, BackTransitionRadius);
				}
			else
				{
				if (BackTransitionEntry != null)
					RemoveEntry((uint)EntryTag.BackTransitionEntry, BackTransitionEntry);
				if (BackTransitionRadius != null)
					RemoveEntry((uint)EntryTag.BackTransitionRadius, BackTransitionRadius);
				}
			// The method value is written last, so GetBackTransitionDefinition only reads the
			// radius for the curve methods that stored one.
			m_backTransitionDefinition.Value = transitionDefinition.DefinitionMethod;
			}

		/// <summary>
		/// Sets the ahead transition definition.
		/// </summary>
		/// <param name="transitionDefinition">TransitionDefinition to be set.</param>
		public void SetAheadTransitionDefinition(TransitionDefinition transitionDefinition)
			{
			// The same rules as the back definition apply: a transition entry for every method
			// except None, and a radius only for the three curve methods.
			if (transitionDefinition.DefinitionMethod != TransitionDefinitionMethod.None)
				{
				if (AheadTransitionEntry == null)
					AddEntry((uint)EntryTag.AheadTransitionEntry, transitionDefinition.Entry.ShallowCopy());
				else if (AheadTransitionEntry != transitionDefinition.Entry)
					ReplaceEntry((uint)EntryTag.AheadTransitionEntry, AheadTransitionEntry, transitionDefinition.Entry.ShallowCopy());


				if (transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeflection ||
						transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveLength ||
						transitionDefinition.DefinitionMethod == TransitionDefinitionMethod.CurveDeltaR)
					{
					if (AheadTransitionRadius == null)
						AddEntry((uint)EntryTag.AheadTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
					else if (AheadTransitionRadius != transitionDefinition.RadiusEntry)
						ReplaceEntry((uint)EntryTag.AheadTransitionRadius, AheadTransitionRadius, transitionDefinition.RadiusEntry.ShallowCopy());
					}
				else if (AheadTransitionRadius != null)
					RemoveEntry((uint)EntryTag.AheadTransitionRadius, AheadTransitionRadius);
				}
			else
				{
				if (AheadTransitionRadius != null)
					RemoveEntry((uint)EntryTag.AheadTransitionRadius, AheadTransitionRadius);
				if (AheadTransitionEntry != null)
					RemoveEntry((uint)EntryTag.AheadTransitionEntry, AheadTransitionEntry);
				}
			// The method value is written last, so GetAheadTransitionDefinition only reads the
			// radius for the curve methods that stored one.
			m_aheadTransitionDefinition.Value = transitionDefinition.DefinitionMethod;
			}

		/// <summary>
		/// Gets the back transition definition.
		/// </summary>
		public TransitionDefinition GetBackTransitionDefinition()
			{
			if (m_backTransitionDefinition.Value != TransitionDefinitionMethod.None)
				{
				// This list of curve methods must match the one in SetBackTransitionDefinition;
				// otherwise the radius is read when none was stored, or dropped when one was.
				if (m_backTransitionDefinition.Value == TransitionDefinitionMethod.CurveDeflection ||
						m_backTransitionDefinition.Value == TransitionDefinitionMethod.CurveLength ||
						m_backTransitionDefinition.Value == TransitionDefinitionMethod.CurveDeltaR)
					return new TransitionDefinition(m_backTransitionDefinition.Value, BackTransitionEntry, BackTransitionRadius);
				return new TransitionDefinition(m_backTransitionDefinition.Value, BackTransitionEntry);
				}
			return new TransitionDefinition();
			}

		/// <summary>
		/// Gets the ahead transition definition.
		/// </summary>
		public TransitionDefinition GetAheadTransitionDefinition()
			{
			if (m_aheadTransitionDefinition.Value != TransitionDefinitionMethod.None)
				{
				// This list of curve methods must match the one in SetAheadTransitionDefinition.
				if (m_aheadTransitionDefinition.Value == TransitionDefinitionMethod.CurveDeflection ||
						m_aheadTransitionDefinition.Value == TransitionDefinitionMethod.CurveLength ||
						m_aheadTransitionDefinition.Value == TransitionDefinitionMethod.CurveDeltaR)
					return new TransitionDefinition(m_aheadTransitionDefinition.Value, AheadTransitionEntry, AheadTransitionRadius);
				return new TransitionDefinition(m_aheadTransitionDefinition.Value, AheadTransitionEntry);
				}
			return new TransitionDefinition();
			}

		/// <inheritdoc/>
		public IntervalMarkerDefinition GetBackElementIntervalMarkerDefinition()
			{
			return m_extendOrTrimHelper.GetBackElementIntervalMarkerDefinition();
			}
		/// <inheritdoc/>
		public IntervalMarkerDefinition GetAheadElementIntervalMarkerDefinition()
			{
			return m_extendOrTrimHelper.GetAheadElementIntervalMarkerDefinition();
			}

		#endregion
		#region Private Implementation

		internal Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionLink GetBackTransition()
			{
			return this.GetBackTransitionDefinition().TransitionLink as Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionLink; 
			}
		internal Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionLink GetAheadTransition()
			{
			return this.GetAheadTransitionDefinition().TransitionLink as Bentley.RalmeNo.LinearGeometry.ComplexConstructions.TransitionLink;
			}

		/// <summary>
		/// Sets the back marker.
		/// </summary>
		/// <returns></returns>
		internal IntervalMarkerDefinitionRuleInterest SetBackElementExtendOrTrimRuleInterest()
			{
			return this.m_extendOrTrimHelper.SetBackElementExtendOrTrimRuleInterest(this.CivilModel, this.TargetProfileEntity, this.BackElement);
			}

		/// <summary>
		/// Sets the ahead marker.
		/// </summary>
		/// <returns></returns>
		internal IntervalMarkerDefinitionRuleInterest SetAheadElementExtendOrTrimRuleInterest()
			{
			return this.m_extendOrTrimHelper.SetAheadElementExtendOrTrimRuleInterest(this.CivilModel, this.TargetProfileEntity, this.AheadElement);
			}
		#endregion
		#region BaseComplexPositionEntityRule

		/// <inheritdoc/>
		protected override TargetEvaluationStatus OnPreEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
			{
			return TargetEvaluationStatus.Accepted;
			}

		/// <inheritdoc/>
		protected override void OnPostEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
			{
			if (objectSpace == null)
				return;

			// Do not update sub-elements if the transition failed.
			if (this.TargetProfileEntity.State != State.Valid)
				return;

			// The old interests are read before the Set...Interest calls below, because those
			// calls may put new interests in the same holders.
			IntervalMarkerDefinitionRuleInterest backRuleMonikerOld = this.BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;
			IntervalMarkerDefinitionRuleInterest aheadRuleMonikerOld = this.AheadIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;

			IntervalMarkerDefinitionRuleInterest backRuleMonikerNew = this.SetBackElementExtendOrTrimRuleInterest();
			IntervalMarkerDefinitionRuleInterest aheadRuleMonikerNew = this.SetAheadElementExtendOrTrimRuleInterest();

			// A new interest is persisted only when it differs from the old one, so an unchanged
			// interest is not written again.
			if (backRuleMonikerNew != null && backRuleMonikerNew != backRuleMonikerOld)
				objectSpace.PersistChanges(backRuleMonikerNew.GetRule());
			
			if (aheadRuleMonikerNew != null && aheadRuleMonikerNew != aheadRuleMonikerOld)
				objectSpace.PersistChanges(aheadRuleMonikerNew.GetRule());

			// When an element no longer needs extending or trimming, its old interest is deleted
			// and the deletion is persisted.
			if (backRuleMonikerNew == null && backRuleMonikerOld != null)
				{
				objectSpace.MarkForDeletion(backRuleMonikerOld);
				objectSpace.PersistChanges(backRuleMonikerOld);
				}
			
			if (aheadRuleMonikerNew == null && aheadRuleMonikerOld != null)
				{
				objectSpace.MarkForDeletion(aheadRuleMonikerOld);
				objectSpace.PersistChanges(aheadRuleMonikerOld);
				}
			}

		#endregion

		/// <summary>
		/// Reverses the back and ahead references of the rule.
		/// </summary>
		public void ReverseRule( object element )
			{
			// Every back/ahead pair is swapped together: constrained points, snap points, offsets,
			// definition methods, transition entries and radii. If one pair is left out, back data
			// ends up attached to the ahead element.
			SwitchConstrainedPoints((int)TargetTag.BackConstrainedPoint, (int)TargetTag.AheadConstrainedPoint);

			SwitchEntries((int)EntryTag.BackComponentSnapPoint, (int)EntryTag.AheadComponentSnapPoint);
			SwitchEntries((int)EntryTag.BackOffset, (int)EntryTag.AheadOffset);
			// The definition methods are fields rather than entries, so they are swapped by hand
			// instead of through SwitchEntries.
			OptionEntry<TransitionDefinitionMethod>  temp;
			temp = m_aheadTransitionDefinition;
			m_aheadTransitionDefinition = m_backTransitionDefinition;
			m_backTransitionDefinition = temp;
			SwitchEntries((int)EntryTag.BackTransitionEntry, (int)EntryTag.AheadTransitionEntry);
			SwitchEntries((int)EntryTag.BackTransitionRadius, (int)EntryTag.AheadTransitionRadius);
			m_extendOrTrimHelper.Reverse();
			}

		#region Utility
		/// <summary>
		/// Gets a value indicating whether [truncate ahead element].
		/// </summary>
		protected bool GetTruncateAheadElement()
			{
			return m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead ||
						 m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both;
			}

		/// <summary>
		/// Sets a value indicating whether [truncate ahead element].
		/// </summary>
		/// <value>
		///   <c>true</c> if [truncate ahead element]; otherwise, <c>false</c>.
		/// </value>
		protected void SetTruncateAheadElement(bool isTruncated)
			{
			// The option combines both sides. For example, Back becomes Both when ahead truncation
			// is set, and Both becomes Back when it is cleared. The back side is never changed
			// here.
			if (isTruncated)
				{
				if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Back || m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both)
					m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Both;
				else
					m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Ahead;
				}
			else
			{
				if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both)
					m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Back;
				else if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead)
					m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.None;
			}
			}

		/// <summary>
		/// Gets the ahead element interval tag.
		/// </summary>
		/// <returns></returns>
		protected int GetAheadElementIntervalTag()
			{
			IntervalMarkerDefinition def = GetAheadElementIntervalMarkerDefinition();
			return def.IntervalTag;
			}
		
		/// <summary>
		/// Gets a value indicating whether [truncate back element].
		/// </summary>
		protected bool GetTruncateBackElement()
			{
			return m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Back ||
						 m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both;
			}
		
		/// <summary>
		/// Sets a value indicating whether [truncate back element].
		/// </summary>
		/// <value>
		///   <c>true</c> if [truncate back element]; otherwise, <c>false</c>.
		/// </value>
		protected void SetTruncateBackElement(bool isTruncated)
			{
			// The option combines both sides. For example, Ahead becomes Both when back truncation
			// is set, and Both becomes Ahead when it is cleared. The ahead side is never changed
			// here.
			if (isTruncated)
				{
				if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Ahead || m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both)
					m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Both;
				else
					m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Back;
				}
			else
			{
				if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Both)
					m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.Ahead;
				else if (m_extendOrTrimHelper.TruncateOption.Value == TransitionExtendOrTrimElementOption.Back)
					m_extendOrTrimHelper.TruncateOption.Value = TransitionExtendOrTrimElementOption.None;
			}
			}
		
		/// <summary>
		/// Gets the back element interval tag.
		/// </summary>
		/// <returns></returns>
		protected int GetBackElementIntervalTag()
			{
			IntervalMarkerDefinition def = GetBackElementIntervalMarkerDefinition();
			return def.IntervalTag;
			}

		#endregion
		#region Swapping

		/// <summary>
		/// Swap to the new back element in the tracker.
		/// </summary>
		/// <param name="objectSpace">object space where the rule lives</param>
		/// <param name="newBackElement">new backward element</param>
		/// <param name="reverse">has no use, just here to be sure that common interface is good</param>
		/// <returns>the back element tag if exist, MinIntValue otherwise.</returns>
		public int SwapToNewBackReference(IObjectTracker objectSpace, LinearEntity2d newBackElement, bool reverse)
			{
			int backId = Int32.MinValue;
			bool istruncated = GetTruncateBackElement();
			// Truncation is turned off before the reference changes so the rule still evaluates
			// when the new element no longer meets the other one; the old flag is kept in
			// istruncated so trimming can be set up again below.
			SetTruncateBackElement(false); // put to extend otherwise the rule will not evaluate if the two group does not intersect anymore.
			SetBackElement(newBackElement);
			// The rule is persisted with the new reference before the extend-or-trim rule is
			// rebuilt, so that rule is built from the new back element.
			objectSpace.PersistChanges(this);
			// Int32.MinValue is returned only when the back element was not truncated before the
			// swap; otherwise the interval tag of the rebuilt marker definition is returned.
			if (istruncated)
				{
				IntervalDefinitionRule rule = SetBackElementExtendOrTrimRule(istruncated);
				if (rule != null)
					objectSpace.PersistChanges(rule);
				backId = GetBackElementIntervalTag();
				}
			return backId;
			}


		/// <summary>
		/// Swap to the new ahead element in the tracker.
		/// </summary>
		/// <param name="objectSpace">object space where the rule lives</param>
		/// <param name="newAheadElement">new ahead element</param>
		/// <param name="reverse">has no use, just here to be sure that common interface is good</param>
		/// <returns>the ahead element tag if exist, MinIntValue otherwise.</returns>
		public int SwapToNewAheadReference(IObjectTracker objectSpace, LinearEntity2d newAheadElement, bool reverse)
			{
			int aheadId = Int32.MinValue;
			bool isTruncated = GetTruncateAheadElement();
			// Truncation is turned off before the reference changes so the rule still evaluates
			// when the new element no longer meets the other one; the old flag is kept in
			// isTruncated so trimming can be set up again below.
			SetTruncateAheadElement(false); // put to extend otherwise the rule will not evaluate if the two group does not intersect anymore.
			SetAheadElement(newAheadElement);
			// The rule is persisted with the new reference before the extend-or-trim rule is
			// rebuilt, so that rule is built from the new ahead element.
			objectSpace.PersistChanges(this);
			// Int32.MinValue is returned only when the ahead element was not truncated before the
			// swap; otherwise the interval tag of the rebuilt marker definition is returned.
			if (isTruncated)
				{
				IntervalDefinitionRule rule = SetAheadElementExtendOrTrimRule(isTruncated);
				if (rule != null)
					objectSpace.PersistChanges(rule);
				aheadId = GetAheadElementIntervalTag();
				}
			return aheadId;
			}
		#endregion
		#region Model Integrity support
		/// <summary>
		/// CheckIntegrity overrides.
		/// </summary>
		protected override void CheckIntegrity(ModelIntegrityReport report)
			{
			// A missing reference on either side is logged. The other checks are left to the base
			// class.
			if (this.BackElement == null)
				report.AddLog(true, this, " : Missing BackElement.");
			if (this.AheadElement == null)
				report.AddLog(true, this, " : Missing AheadElement.");
			}
		#endregion
		}
	}
