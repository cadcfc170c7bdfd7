using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
	/// <summary>
	/// Abstract class to express a rule that has a back element as it reference.
	/// </summary>
	public abstract class BackElementRule : BaseLinElemHorizontalRule, IBackElementRule
		{
		private enum TargetTag
			{
			BackConstrainedPoint = 1,
			}

		private enum EntryTag
			{
			BackOffset = 1,
			BackComponentSnapPoint = 31
			}

		/// <summary>
		/// Set the transition definition of the back element of the reference geometry.
		/// </summary>
		/// <param name="transitionDefinition">The transition Definition</param>
		public abstract void SetBackTransitionDefinition(TransitionDefinition transitionDefinition);

		/// <summary>
		/// Get the transition definition of the back element of the reference geometry.
		/// </summary>
		/// <returns>The transition Definition</returns>
		public abstract TransitionDefinition GetBackTransitionDefinition();

		/// <summary>
		/// Get the geometry of transition definition of the back element of the reference geometry.
		/// </summary>
		/// <returns>The transition geometry</returns>
		public abstract LinearElement GetBackTransitionGeometry();

		//--------------------------------------------
		// Accessor
		//--------------------------------------------
		private class Accessor : BackInstanceAccessor
			{
			BackElementRule m_rule;
			public Accessor(BackElementRule rule)
				{
				m_rule = rule;
				}

			public override IObjectHolder BackExtenOrTrimfInfoHolder
				{
				get { return m_rule.m_backExtenOrTrimfInfoHolder; }
				set { m_rule.m_backExtenOrTrimfInfoHolder = value; }
				}

			public override OptionEntry<ElementExtendOrTrimElementOption> TruncateOption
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

		private OptionEntry<ElementExtendOrTrimElementOption> m_truncateOption = new OptionEntry<ElementExtendOrTrimElementOption>(ElementExtendOrTrimElementOption.None);
		private OptionEntry<SpiralType> m_backTransitionSpiralType = new OptionEntry<SpiralType>(default(SpiralType));
		private IObjectHolder m_backExtenOrTrimfInfoHolder = new ObjectHolder();

		#region Constructor
		internal BackElementRule()
			:
			base()
			{
			m_extendOrTrimHelper = new ElementExtendOrTrimHelper(new Accessor(this));
			}

		/// <summary>
		/// Initializes a new instance of the <see cref="BackElementRule"/> class.
		/// </summary>
		/// <param name="civilModel">The civil model.</param>
		/// <param name="backElementReference">The back element of the reference geometry.</param>
		/// <param name="backOffset">The back offset of the reference geometry.</param>
		/// <param name="truncateOption">The truncate option of the reference geometry.</param>
		/// <param name="constrainedPointEntity2dFactory">The constrained Point Entity 2d Factory.</param>
		public BackElementRule(
			Model.CivilModel civilModel,
			LinearEntity2d backElementReference,
			OffsetEntry backOffset,
			OptionEntry<ElementExtendOrTrimElementOption> truncateOption,
			IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
			:
			base(civilModel)
			{
			constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.BackConstrainedPoint, this, backElementReference, default(DPoint3d), true);

			AddEntry((uint)EntryTag.BackOffset, backOffset.ShallowCopy());
			if (truncateOption != null)
				m_truncateOption.Value = truncateOption.Value;
			m_extendOrTrimHelper = new ElementExtendOrTrimHelper(new Accessor(this));
			}
		#endregion

		#region Back Extend or Trim IntervalMarkerDefinition
		/// <summary>
		/// Gets the back element.
		/// </summary>
		/// <value>The back element.</value>
		public LinearEntity2d BackElement
			{
			get { return BackElementConstrainedPoint == null ? null : BackElementConstrainedPoint.BaseElement; }
			}
		/// <summary>
		/// Gets the back element constrained point.
		/// </summary>
		/// <value>The back element constrained point.</value>
		public ConstrainedPointEntity2d BackElementConstrainedPoint
			{
			get { return GetContrainedPoint((int)TargetTag.BackConstrainedPoint); }
			}

		/// <summary>
		/// Gets the back offset.
		/// </summary>
		/// <value>The back offset.</value>
		public OffsetEntry BackOffset
			{
			get { return (OffsetEntry)GetEntry((uint)EntryTag.BackOffset); }
			}

		/// <summary>
		/// Gets a value indicating whether this instance is extend or trim back element.
		/// </summary>
		/// <value>
		/// <c>true</c> if this instance is extend or trim back element; otherwise, <c>false</c>.
		/// </value>
		public BoolEntry isExtendOrTrimBackElement
			{
			get { return new BoolEntry(m_extendOrTrimHelper.TruncateOption.Value == ElementExtendOrTrimElementOption.Back); }
			}

		/// <summary>
		/// Gets the truncate option.
		/// </summary>
		/// <value>The truncate option.</value>
		public OptionEntry<ElementExtendOrTrimElementOption> TruncateOption
			{
			get { return m_extendOrTrimHelper.TruncateOption; }
			set { m_extendOrTrimHelper.TruncateOption = value; }
			}

		/// <summary>
		/// Sets the truncate back element.
		/// </summary>
		/// <param name="isTruncated">if set to <c>true</c> [is truncated].</param>
		public void SetTruncateBackElement(bool isTruncated)
			{
			if (isTruncated)
				{
				m_extendOrTrimHelper.TruncateOption.Value = ElementExtendOrTrimElementOption.Back;
				}
			else
				{
				m_extendOrTrimHelper.TruncateOption.Value = ElementExtendOrTrimElementOption.None;
				}
			}

		/// <summary>
		/// Gets a value indicating whether this instance is truncate back element.
		/// </summary>
		/// <returns><c>true</c> if this instance is truncate back element; otherwise, <c>false</c>.</returns>
		public bool GetTruncateBackElement()
			{
			return (m_extendOrTrimHelper.TruncateOption.Value == ElementExtendOrTrimElementOption.Back);
			}

		/// <summary>
		/// Gets the back component snap point.
		/// </summary>
		public PointEntry BackComponentSnapPoint
			{
			get
				{
				return GetEntry((uint)EntryTag.BackComponentSnapPoint) as PointEntry;
				}
			}
		


		/// <summary>
		/// Gets the back transition spiral type.
		/// </summary>
		/// <value>The back transition spiral type.</value>
		internal OptionEntry<SpiralType> BackTransitionSpiralType
			{
			set
				{
				m_backTransitionSpiralType = value;
				}
			get
				{
				return m_backTransitionSpiralType;
				}
			}

		/// <summary>
		/// Determines the reference linear element.
		/// </summary>
		/// <param name="linearEntity">The linear entity.</param>
		/// <param name="entry">The entry.</param>
		/// <returns></returns>
		internal static LinearElement DetermineReferenceLinearElement(LinearEntity2d linearEntity, PointEntry entry)
			{
			LinearElement ret = linearEntity?.BaseGeometry;

			if (entry != null)
				{
				// Check Complex. We can use snapped point to determine 'BackElement' element ...
				if (linearEntity?.BaseGeometry is LinearComplex)
					{
					var rule = entry.PointElement.GeometricRule as Pnt2dToLinElemPositionRule;
					if (rule != null)
						{
						LinearElement linearElement = rule.GetSnappedSegmentGeometry();
						if (linearElement != null)
							{
							ret = linearElement;
							}
						}
					}
				}

			return ret;
			}

		/// <summary>
		/// Gets the back linear element.
		/// </summary>
		internal LinearElement BackLinearElement
			{
			get { return DetermineReferenceLinearElement(BackElement, BackComponentSnapPoint); }
			}

		/// <summary>
		/// Sets the back element extend or trim rule interest.
		/// </summary>
		/// <returns></returns>
		internal IntervalMarkerDefinitionRuleInterest SetBackElementExtendOrTrimRuleInterest()
			{
			return m_extendOrTrimHelper.SetBackElementExtendOrTrimRuleInterest(CivilModel, TargetLinearEntity, BackElement, UseStartPointForTrimming);
			}

		/// <summary>
		/// Gets the back interval marker definition holder.
		/// </summary>
		/// <value>The back interval marker definition holder.</value>
		internal IObjectHolder BackIntervalMarkerDefinitionHolder
			{
			get { return m_backExtenOrTrimfInfoHolder; }
            set { m_backExtenOrTrimfInfoHolder = m_extendOrTrimHelper.BackIntervalMarkerDefinitionHolder = value; }
            }
		#endregion

		/// <summary>
		/// Sets the back component snap point.
		/// </summary>
		/// <param name="point">The point.</param>
		public void SetBackComponentSnapPoint(PointEntry point)
			{
			Entry oldEntry = GetEntry((uint)EntryTag.BackComponentSnapPoint);

			if (oldEntry == null && point != null)
				{
				AddEntry((uint)EntryTag.BackComponentSnapPoint, point.ShallowCopy());
				}
			else if (oldEntry != null && point == null)
				{
				RemoveEntry((uint)EntryTag.BackComponentSnapPoint, oldEntry);
				}
			else if (oldEntry != null && point != oldEntry)
				{
				ReplaceEntry((uint)EntryTag.BackComponentSnapPoint, oldEntry, point.ShallowCopy());
				}
			}

		/// <summary>
		/// Sets the back element.
		/// </summary>
		/// <param name="newBackElement">The new back linear element.</param>
		/// <param name="reverse">if set to <c>true</c> [reverse].</param>		
		public void SetBackElement(LinearEntity2d newBackElement, bool reverse)
			{
			if (BackElementConstrainedPoint.BaseElement == newBackElement) return;

			TwoDSpace twoDSpace = BackElementConstrainedPoint.GeometricSpace as TwoDSpace;
			if (twoDSpace != null)
				{
				twoDSpace.GetConstrainedPointEntity2dFactory()
						 .CreateConstrainedPointEntity2d((int)TargetTag.BackConstrainedPoint, this, newBackElement, default(DPoint3d), true);
				}

			if (reverse)
				{
				UpdateOnReversedReference();
				}
			}

		internal virtual void UpdateOnReversedReference() // Relationships are broken for Back element if we just reverse the reference ... We need to do extra steps.
			{
			BackOffset.Value = -(BackOffset.Value);
			}


		internal virtual bool UseStartPointForTrimming
			{
			get { return true; }
			}

		/// <summary>
		/// Sets the back element extend or trim.
		/// </summary>
		/// <param name="isTrimmed">if set to <c>true</c> [is trimmed].</param>
		/// <returns></returns>
		public IntervalDefinitionRule SetBackElementExtendOrTrimRule(bool isTrimmed)
			{
			return m_extendOrTrimHelper.SetBackElementExtendOrTrimRule(CivilModel, isTrimmed, TargetLinearEntity, BackElement, UseStartPointForTrimming);
			}

		/// <summary>
		/// Sets the back element extend or trim.
		/// </summary>
		/// <param name="isTrimmed">if set to <c>true</c> [is trimmed].</param>
		/// <param name="backElement">The back element.</param>
		/// <returns></returns>
		public IntervalDefinitionRule SetBackElementExtendOrTrimRule(bool isTrimmed, LinearEntity2d backElement)
			{
			return m_extendOrTrimHelper.SetBackElementExtendOrTrimRule(CivilModel, isTrimmed, TargetLinearEntity, backElement != null ? backElement : BackElement, UseStartPointForTrimming);
			}

		/// <summary>
		/// Gets the back element interval marker definition.
		/// </summary>
		/// <returns></returns>
		public IntervalMarkerDefinition GetBackElementIntervalMarkerDefinition()
			{
			return m_extendOrTrimHelper.GetBackElementIntervalMarkerDefinition();
			}
		/// <summary>
		/// Gets the back element interval tag.
		/// </summary>
		/// <returns>Interval Tag</returns>
		public int GetBackElementIntervalTag()
			{

			return m_extendOrTrimHelper.GetBackElementIntervalMarkerDefinition().IntervalTag;
			}

		/// <summary>
		/// Sets the truncate option.
		/// </summary>
		/// <param name="truncateOption">The truncate option.</param>
		public void SetTruncateOption(OptionEntry<ElementExtendOrTrimElementOption> truncateOption)
			{
			m_extendOrTrimHelper.SetTruncateOption(truncateOption);
			}

		/// <summary>(methods for programmatic use)
		/// Swap to new reference.
		/// </summary>
		/// <param name="objectSpace">The object space.</param>
		/// <param name="newBackElement">The new back linear element.</param>
		/// <param name="reverse">if set to <c>true</c> [reverse].</param>
		/// <returns>Interval Tag</returns>
		public int SwapToNewBackReference(IObjectTracker objectSpace, LinearEntity2d newBackElement, bool reverse)
			{
			return BackElementRule.SwapToNewReference(objectSpace, this, newBackElement, reverse);
			}

		internal static int SwapToNewReference(IObjectTracker objectSpace, IBackElementRule backRule, LinearEntity2d newBackElement, bool reverse)
			{
			int retTag = int.MinValue;

			bool isTemplateTrimmed = backRule.GetTruncateBackElement();

			backRule.SetTruncateBackElement(false);
			backRule.SetBackElement(newBackElement, reverse);

			objectSpace.PersistChanges(backRule);

			if (isTemplateTrimmed)
				{
				IntervalDefinitionRule oInterDefRule = backRule.SetBackElementExtendOrTrimRule(true);
				if (oInterDefRule != null)
				    objectSpace.PersistChanges(oInterDefRule);

				retTag = backRule.GetBackElementIntervalTag();
				}

			return retTag;
			}



		/// <summary>
		/// Gets the back transition definition.
		/// </summary>
		/// <param name="method">The method.</param>
		/// <param name="trEntry">The tr entry.</param>
		/// <param name="radiusEntry">The radius entry.</param>
		/// <returns></returns>
		public TransitionDefinition GetBackTransitionDefinition(TransitionDefinitionMethod method, Entry trEntry, RadiusEntry radiusEntry)
			{
			TransitionDefinition td = new TransitionDefinition();

			switch (method)
				{
				case TransitionDefinitionMethod.None:
					break;
				case TransitionDefinitionMethod.CurveDeflection:
				case TransitionDefinitionMethod.CurveLength:
				case TransitionDefinitionMethod.CurveDeltaR:
					{
					if (radiusEntry == null)
						return null;

					td = new TransitionDefinition(method, trEntry, radiusEntry);
					break;
					}
				default:
					td = new TransitionDefinition(method, trEntry);
					break;
				}
			
			td.SetSpiralType(BackTransitionSpiralType.Value);
			return td;
			}



		/// <summary>
		/// Gets the synchronizable interest.
		/// </summary>
		/// <value>The synchronizable interest.</value>
		protected override IEnumerable<Entity> SynchronizableInterest
			{
			get
				{
				foreach (Entity entity in base.SynchronizableInterest)
					{
					yield return entity;
					}
					yield return BackElementConstrainedPoint.BaseElement;
				}
			}

		/// <summary>
		/// Gets a value indicating whether this instance is target connecting reverse to back element.
		/// </summary>
		/// <value>
		/// <c>true</c> if this instance is target connecting reverse to back element; otherwise, <c>false</c>.
		/// </value>
		public virtual bool IsTargetConnectingReverseToBackElement
			{
			get { return false; }
			}

		/// <summary>
		/// Gets the reference interest for the specified linear entity.
		/// </summary>
		/// <param name="entity">The entity in question.</param>
		/// <returns>BaseGeometryOnly for the back element or when there is none.</returns>
		protected override Linear2dReferenceInterest GetLinear2dReferenceInterest(LinearEntity2d entity)
			{
			if (BackElement == null)
				return Linear2dReferenceInterest.BaseGeometryOnly;

			if (entity == BackElement)
				return Linear2dReferenceInterest.BaseGeometryOnly;

			return base.GetLinear2dReferenceInterest(entity);
		}

		/// <include file='doc.xml' path='doc/member[@name="OnPostEvaluation"]/*' />
		protected override void OnPostEvaluation(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents)
			{
			if (objectSpace == null) return;

			var existingBackRule = BackIntervalMarkerDefinitionHolder.ObjectReference as IntervalMarkerDefinitionRuleInterest;
			IntervalMarkerDefinitionRuleInterest rule = null;

			//
			// Truncate Back
			//
			rule = SetBackElementExtendOrTrimRuleInterest();
			if(rule != null && rule != existingBackRule)
				objectSpace.PersistChanges(rule.GetRule());

			if (rule == null && existingBackRule != null)
				{
				objectSpace.MarkForDeletion(existingBackRule);
				objectSpace.PersistChanges(existingBackRule);
				}
			}


		/// <summary>
		/// Sets the truncate option (with option to persist the model).
		/// </summary>
		/// <param name="objectSpace">The object space.</param>
		/// <param name="trimOpt">truncate option</param>
		/// <returns>newly set truncate option</returns>
		public ElementExtendOrTrimElementOption SetTruncateOption(IObjectTracker objectSpace, ElementExtendOrTrimElementOption trimOpt)
			{
			TruncateOption.Value = trimOpt;
			m_extendOrTrimHelper.SetTruncateOption(TruncateOption);
            if(objectSpace != null)
			objectSpace.PersistChanges(this);

			return TruncateOption.Value;
			}

		/// <include file='doc.xml' path='doc/member[@name="CheckIntegrity"]/*' />
		protected override void CheckIntegrity(ModelIntegrityReport report)
			{
			if (BackElement == null)
				{
				report.AddLog(true, this, " : Missing Back Element");
				}
			}

		#region Back Extend Or Trim IntervalMarkerDEfinition
		/// <AutoGeneratedDoc>
		/// Helper object for managing the back element of a target linear element inside rule.
		/// </AutoGeneratedDoc>
		[DoNotCopy]
		private ElementExtendOrTrimHelper m_extendOrTrimHelper;
		#endregion
		}
	}
