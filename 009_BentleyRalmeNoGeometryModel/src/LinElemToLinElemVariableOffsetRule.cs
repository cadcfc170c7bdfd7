/*
 * Builds a 2D linear target element by offsetting a referenced linear entity. The offset is either
 * one constant value over the whole reference or a value that runs linearly from a start offset to
 * an end offset over a span of distances along the reference. Every public constructor follows the
 * same order: Initialize registers the reference, SetOffsetDefinition stores the offset entries
 * and sets OffsetMethod, SetDistanceDefinition reads OffsetMethod and stores the distance entries
 * and constrained points, SetSpiralized settles the spiral flag, and CreateGeometry or
 * UpdateGeometry builds the target. Parameter values live in base-class entry slots keyed by
 * EntryTag, while the method choices live in option fields on the rule. ConstructTarget uses a
 * sub-element builder when the start offset is driven by an OffsetParameterByLinearEntity2dRule, a
 * dedicated offset-and-ratio builder, or a general builder for the other methods.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using Bentley.RalmeNo.Dgn.Toplology;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECSystem;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using Bentley.Logging;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Implements IGeometryTagProvider so that tag queries on the target are answered by relating
    /// each piece of the offset result back to the tags of the reference geometry.
    /// </summary>
    public class LinElemToLinElemVariableOffsetRule : BaseLinElemHorizontalRule, IGeometryTagProvider
    {
		/// <summary>
		/// Numeric values are the keys passed to AddEntry, ReplaceEntry, RemoveEntry and GetEntry,
		/// so changing a value changes which stored entry a property reads.
		/// </summary>
		public enum EntryTag
		{
			StartDistance = 0,
			StartOffset = 1,
			EndDistance = 2,
			EndOffset = 3,
			Ratio = 4,
			/// <summary>
			/// Holds a magnitude only; the side comes from UnsignedOffsetSide, and ConstructTarget
			/// turns that side into a factor of -1 or 1.
			/// </summary>
			UnsignedOffset = 7,
			SingleOffset = 8,
			/// <summary>
			/// Used only with the GivenLength end method, where the end distance is derived from
			/// the start distance plus this length.
			/// </summary>
			EndLength = 9,
			Spiralized = 10
		}

		/// <summary>
		/// Created on first use by the Log property, never in a constructor.
		/// </summary>
		private ILogger m_logger;

        /// <summary>
        /// When false and the reference has a BaseLinearEntity2d, every builder takes its geometry
        /// from that base entity instead of from the reference itself; Initialize sets it to true.
        /// </summary>
        private bool m_doNotUseBaseOfInterval;
        /// <summary>
        /// Both distance methods start as EntireElement and are overwritten at the end of every
        /// SetDistanceDefinition call.
        /// </summary>
        private OptionEntry<DistanceDefinitionMethod> m_startDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
        private OptionEntry<DistanceDefinitionMethod> m_endDistanceMethod = new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);
        /// <summary>
        /// SetDistanceDefinition reads this value, so SetOffsetDefinition must have set it before
        /// distance entries are chosen.
        /// </summary>
        private OptionEntry<OffsetDefinitionMethod> m_offsetMethod = new OptionEntry<OffsetDefinitionMethod>(OffsetDefinitionMethod.SingleOffset);
        private OptionEntry<OffsetSide> m_offsetSide = new OptionEntry<OffsetSide>(OffsetSide.Left);
        /// <summary>
        /// ReverseSolution.True flips the direction of a GivenLength span and the sign of an offset
        /// change derived from the ratio.
        /// </summary>
        private OptionEntry<ReverseSolution> m_solutionSelection = new OptionEntry<ReverseSolution>(ReverseSolution.False);
        /// <summary>
        /// Initialize replaces this default with BaseGeometryOnly, so rules made by any public
        /// constructor start from the plain base geometry.
        /// </summary>
        private OptionEntry<OffsetGeometryType> m_offsetGeometryType = new OptionEntry<OffsetGeometryType>(OffsetGeometryType.IntervalExtendedGeometry);
        /// <summary>
        /// Reset by SetSpiralized to the caller's flag only for SingleOffset, and used only when
        /// the base geometry is a LinearComplex and the start and end offsets are near equal.
        /// </summary>
        private BoolEntry m_spiralized = new BoolEntry(false);
       
        #region Constructors

		/// <summary>
		/// Sets up no reference or entries; Initialize does not run on this path.
		/// </summary>
		protected LinElemToLinElemVariableOffsetRule()
        { }

        /// <summary>
        /// Internal factory that returns a bare instance through the protected constructor.
        /// </summary>
        internal static LinElemToLinElemVariableOffsetRule Create()
        {
            return new LinElemToLinElemVariableOffsetRule();
        }

        /// <summary>
        /// Shared first step of every public constructor; the reference is registered as mandatory
        /// in the ReferencedElement slot that LinearElementReference reads.
        /// </summary>
        private void Initialize(LinearEntity2d reference)
        {
            m_doNotUseBaseOfInterval = true;
            m_offsetGeometryType.Value = OffsetGeometryType.BaseGeometryOnly;
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, reference);
        }

        // This constructor creates a new model linked rule that will construct its target based
        // on the supplied construction parameters.
        public LinElemToLinElemVariableOffsetRule(CivilModel civilModel,
            LinearEntity2d reference,
            OffsetDefinition offsetDefinition,
            ILinearEntity2dFactory factory,
            bool targetIsOwned)
            : base(civilModel)
		{
            // Offset entries must be stored before distance entries because SetDistanceDefinition
            // checks OffsetMethod to decide whether any distance entries are kept.
            Initialize(reference);
            SetOffsetDefinition(offsetDefinition);

			var distanceDefinition = new DistanceDefinition();
            SetDistanceDefinition(distanceDefinition, reference);
			var booleanDefinition = new BoolEntry();
			booleanDefinition.Value = false;
			// The spiral flag passed here is false, so even a SingleOffset rule built by this
			// constructor starts unspiralized.
			SetSpiralized(offsetDefinition, booleanDefinition);
			// The target does not exist yet, so a new one is made through the factory;
			// targetIsOwned is handed on to CreateGeometry.
			CreateGeometry(factory, targetIsOwned);
		}

        // This constructor creates a new model linked rule that will construct its target based
        // on the supplied construction parameters at the end of the optimized rule creation.
        public LinElemToLinElemVariableOffsetRule(CivilModel civilModel,
            LinearEntity2d reference,
            OffsetDefinition offsetDefinition,
            LinearEntity2d target,
            bool targetIsOwned)
            : base(civilModel, target, targetIsOwned)
		{
            Initialize(reference);
            SetOffsetDefinition(offsetDefinition);

			var distanceDefinition = new DistanceDefinition();
            SetDistanceDefinition(distanceDefinition, reference);
			var booleanDefinition = new BoolEntry();
			booleanDefinition.Value = false;
			SetSpiralized(offsetDefinition, booleanDefinition);
			// The target was given to the base constructor, so this path calls UpdateGeometry
			// rather than CreateGeometry.
			UpdateGeometry();
		}

		/// <summary>
		/// Like the factory constructor above but with a caller-supplied distance definition; the
		/// target is always created with targetIsOwned false.
		/// </summary>
		public LinElemToLinElemVariableOffsetRule(CivilModel civilModel,
            LinearEntity2d reference,
            OffsetDefinition offsetDefinition,
            DistanceDefinition distanceDefinition,
            ILinearEntity2dFactory factory)
            : base(civilModel)
		{
            Initialize(reference);
            SetOffsetDefinition(offsetDefinition);
            SetDistanceDefinition(distanceDefinition, reference);
			var spiralized = new BoolEntry();
			spiralized.Value = false;
			SetSpiralized(offsetDefinition, spiralized);
			CreateGeometry(factory, false);
		}

		/// <summary>
		/// The only constructor that takes the caller's spiral flag and reverse-solution choice
		/// instead of fixed defaults.
		/// </summary>
		public LinElemToLinElemVariableOffsetRule(CivilModel civilModel,
			LinearEntity2d reference,
			OffsetDefinition offsetDefinition,
			DistanceDefinition distanceDefinition,
			BoolEntry spiralized,
			OptionEntry<ReverseSolution> reverseSolution,
			ILinearEntity2dFactory factory)
			: base(civilModel)
        {
            Initialize(reference);
			SetOffsetDefinition(offsetDefinition);
			SetDistanceDefinition(distanceDefinition, reference);
			// Assigned before CreateGeometry so that the first build already honours the chosen
			// solution; the caller's entry object itself is kept in the field.
			m_solutionSelection = reverseSolution;
			SetSpiralized(offsetDefinition, spiralized);
			CreateGeometry(factory, false);
		}

		/// <summary>
		/// Same as the factory constructor with a distance definition, except that targetIsOwned is
		/// passed through to CreateGeometry.
		/// </summary>
		public LinElemToLinElemVariableOffsetRule(CivilModel civilModel,
			LinearEntity2d reference,
			OffsetDefinition offsetDefinition,
			DistanceDefinition distanceDefinition,
			ILinearEntity2dFactory factory,
			bool targetIsOwned)
			: base(civilModel)
        {
            Initialize(reference);
            SetOffsetDefinition(offsetDefinition);
            SetDistanceDefinition(distanceDefinition, reference);

			var spiralized = new BoolEntry();
			spiralized.Value = false;
			SetSpiralized(offsetDefinition, spiralized);
			CreateGeometry(factory, targetIsOwned);
		}

        /// <summary>
        /// Construct from Range by Ref_Sub constructor.
        /// </summary>
        public LinElemToLinElemVariableOffsetRule(CivilModel civilModel,
            LinearEntity2d reference,
            DistanceAlongEntry startDistanceEntry,
            OffsetEntry startOffsetEntry,
            DistanceAlongEntry endDistanceEntry,
            OffsetEntry endOffsetEntry,
            ILinearEntity2dFactory factory)
            : base(civilModel)
		{
            Initialize(reference);
            // Both ends use GivenDistance, so SetDistanceDefinition stores both distance entries
            // and, for an in-plan reference, both constrained points.
            var distanceDefinition = new DistanceDefinition(DistanceDefinitionMethod.GivenDistance, startDistanceEntry,
                DistanceDefinitionMethod.GivenDistance, endDistanceEntry);
            var offsetDefinition = new OffsetDefinition(startOffsetEntry, endOffsetEntry);
            SetOffsetDefinition(offsetDefinition);
            SetDistanceDefinition(distanceDefinition, reference);
            BoolEntry spiralized = new BoolEntry();
			spiralized.Value = false;
			// A null offset definition makes SetSpiralized clear the flag without reading the
			// spiralized argument.
			SetSpiralized(null, spiralized);
			CreateGeometry(factory, false);
		}

        /// <summary>
        /// Construct from Range by Ref_Sub constructor. The reference parameter should store the reference alignment.
        /// And the referenced sub element is implicitly supposed to be the target.
        /// Call after optimized rule creation.
        /// </summary>
        public LinElemToLinElemVariableOffsetRule(CivilModel civilModel,
            LinearEntity2d reference,
            DistanceAlongEntry startDistanceEntry,
            OffsetEntry startOffsetEntry,
            DistanceAlongEntry endDistanceEntry,
            OffsetEntry endOffsetEntry,
            LinearEntity2d target)
            : base(civilModel, target, false)
		{
            // Same setup as the previous constructor, but the target already exists, so it is
            // recomputed with UpdateGeometry.
            Initialize(reference);
            var distanceDefinition = new DistanceDefinition(DistanceDefinitionMethod.GivenDistance, startDistanceEntry,
                DistanceDefinitionMethod.GivenDistance, endDistanceEntry);
            var offsetDefinition = new OffsetDefinition(startOffsetEntry, endOffsetEntry);
            SetOffsetDefinition(offsetDefinition);
            SetDistanceDefinition(distanceDefinition, reference);
            BoolEntry spiralized = new BoolEntry();
            spiralized.Value = false;
            SetSpiralized(null, spiralized);
			UpdateGeometry();
		}
		#endregion

		#region Solution Selection Choice
		/// <summary>
		/// The setter swaps the whole option object and does not rebuild the target by itself.
		/// </summary>
		public OptionEntry<ReverseSolution> SolutionSelection
		{
			get { return this.m_solutionSelection; }
			set { this.m_solutionSelection = value; }
		}

		#endregion

		#region Start Distance
		public DistanceAlongEntry StartDistance
		{
			get { return (DistanceAlongEntry)GetEntry((uint) EntryTag.StartDistance); }
		}

		/// <summary>
		/// Returns false when the entry or its Parameter is absent, so callers need no null checks
		/// of their own; the other Constrained properties follow the same pattern.
		/// </summary>
		public bool StartDistanceConstrained
		{
			get
			{
				if (this.StartDistance != null && this.StartDistance.Parameter != null)
					return this.StartDistance.Parameter.IsConstrained;
				else
					return false;
			}
		}
		#endregion

		#region Start Offset
		/// <summary>
		/// Start Offset
		/// </summary>
		public OffsetEntry StartOffset
		{
			get { return (OffsetEntry)GetEntry((uint)EntryTag.StartOffset); }
		}

		public bool StartOffsetConstrained
		{
			get
			{
				if (this.StartOffset != null && this.StartOffset.Parameter != null)
					return this.StartOffset.Parameter.IsConstrained;
				else
					return false;
			}
		}

		#endregion

		#region Single Offset
		/// <summary>
		/// Filled only while OffsetMethod is SingleOffset; VariableOffset removes it.
		/// </summary>
		public OffsetEntry SingleOffset
		{
			get { return (OffsetEntry)GetEntry((uint)EntryTag.SingleOffset); }
		}

		public bool SingleOffsetConstrained
		{
			get
			{
				if (this.SingleOffset != null && this.SingleOffset.Parameter != null)
					return this.SingleOffset.Parameter.IsConstrained;
				else
					return false;
			}
		}

		#endregion

		#region Unsigned Offset
		/// <summary>
		/// Filled only while OffsetMethod is UnsignedSingleOffset.
		/// </summary>
		public OffsetEntry UnsignedOffset
		{
			get { return (OffsetEntry)GetEntry((uint)EntryTag.UnsignedOffset); }
		}

		public bool UnsignedOffsetConstrained
		{
			get
			{
				if (this.UnsignedOffset != null && this.UnsignedOffset.Parameter != null)
					return this.UnsignedOffset.Parameter.IsConstrained;
				else
					return false;
			}
		}

		#endregion

		#region End Distance
		/// <summary>
		/// End Distance
		/// </summary>
		public DistanceAlongEntry EndDistance
		{
			get { return (DistanceAlongEntry)GetEntry((uint)EntryTag.EndDistance); }
		}

		public bool EndDistanceConstrained
		{
			get
			{
				if (this.EndDistance != null && this.EndDistance.Parameter != null)
					return this.EndDistance.Parameter.IsConstrained;
				else
					return false;
			}
		}

        #endregion

        #region End Length
        /// <summary>
        /// End Length
        /// </summary>
        public DistanceEntry EndLength
        {
            // Present only while the end distance method is GivenLength; every other end method
            // removes it.
            get { return (DistanceEntry)GetEntry((uint)EntryTag.EndLength); }
        }
        #endregion

        #region End Offset
        /// <summary>
        ///  End Offset
        /// </summary>
        public OffsetEntry EndOffset
		{
			get { return (OffsetEntry)GetEntry((uint)EntryTag.EndOffset); }
		}

		public bool EndOffsetConstrained
		{
			get
			{
				if (this.EndOffset != null && this.EndOffset.Parameter != null)
					return this.EndOffset.Parameter.IsConstrained;
				else
					return false;
			}
		}

		#endregion

		#region Ratio
		/// <summary>
		/// Ratio
		/// </summary>
		public RatioEntry Ratio
		{
			// Read through Value.DecimalRatio by the builders and required by the OffsetAndRatio
			// method.
			get { return (RatioEntry)GetEntry((uint)EntryTag.Ratio); }
		}
		#endregion

		#region Offset Method
		/// <summary>
		/// Offset Method
		/// </summary>
		public OptionEntry<OffsetDefinitionMethod> OffsetMethod
		{
			// The setter replaces the option object, while SetOffsetDefinition only changes its
			// Value.
			get { return this.m_offsetMethod; }
            set { this.m_offsetMethod = value; }
        }

        #endregion

        #region Offset Geometry Type(Base vs. Interval)
        /// <summary>
        /// Selects the plain base geometry or the interval-extended geometry as the source of the
        /// offset, and also decides what GetLinear2dReferenceInterest reports.
        /// </summary>
        public OptionEntry<OffsetGeometryType> GeometryType
        {
            get { return this.m_offsetGeometryType; }
            set { this.m_offsetGeometryType = value; }
        }
        #endregion

        #region Unsigned Offset Side
        /// <summary>
        /// Left makes the unsigned magnitude negative when ConstructTarget multiplies it by -1; any
        /// other side keeps it positive.
        /// </summary>
        public OptionEntry<OffsetSide> UnsignedOffsetSide
		{
			get { return this.m_offsetSide; }
			set { this.m_offsetSide = value; }
		}
		#endregion

		#region Start Distance Method
		/// <summary>
		/// Start Distance Method - Defines how the start distance is calculated
		/// </summary>
		public OptionEntry<DistanceDefinitionMethod> StartDistanceMethod
		{
			get { return this.m_startDistanceMethod; }
			set { this.m_startDistanceMethod = value; }
		}
		#endregion

		#region End Distance Method
		/// <summary>
		/// End Distance Method - Defines how the end distance is calculated
		/// </summary>
		public OptionEntry<DistanceDefinitionMethod> EndDistanceMethod
		{
			get { return this.m_endDistanceMethod; }
			set { this.m_endDistanceMethod = value; }
		}
		#endregion

		#region Spiralized
		/// <summary>
		/// Spiralized
		/// </summary>
		public BoolEntry Spiralized
		{
			get { return this.m_spiralized; }
			set { this.m_spiralized = value; }
		}
		#endregion

		#region DoNotUseBaseOfInterval
		internal bool DoNotUseBaseOfInterval
		{
			get { return this.m_doNotUseBaseOfInterval; }
			set { this.m_doNotUseBaseOfInterval = value; }
		}
        #endregion

        #region Reference Element
        /// <summary>
        /// Slot 0 holds the main reference; slot 1 is filled lazily by ConstructTargetFromRefSub
        /// the first time that path runs.
        /// </summary>
        private enum ReferenceTag
        {
            ReferencedElement = 0,
            ReferencedSubElement = 1
        }
        public LinearEntity2d LinearElementReference
        {
            get { return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.ReferencedElement); }
        }

        /// <summary>
        /// Returns null until ConstructTargetFromRefSub has registered the sub element.
        /// </summary>
        public LinearEntity2d SubLinearElementReference
        {
            get { return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.ReferencedSubElement); }
        }
        #endregion

        /// <summary>
        /// The logger is named after the runtime type, so subclasses log under their own name.
        /// </summary>
        private ILogger Log
		{
			get
			{
				if (m_logger == null)
				{
					m_logger = LoggerManager.CreateLogger(GetType().ToString());
				}

				return m_logger;
			}
		}

        /// <summary>
        /// Replaces the main reference in slot 0 and then rebuilds the target at once, so the
        /// target never reflects the old reference.
        /// </summary>
        public void SetReferenceGeometry(LinearEntity2d referenceElement)
        {
            ReplaceReferenceEntity((uint)ReferenceTag.ReferencedElement, LinearElementReference, referenceElement);

            // Update the target geometry for a geometry entity reference change
            UpdateGeometry();
		}

        #region Set Geometric Definitions

        /// <summary>
        /// Keys of the constrained points that shadow the start and end distance entries on the
        /// reference.
        /// </summary>
        private enum TargetTag
        {
            StartConstrainedPoint = 0,
            EndConstrainedPoint = 1
        }

        /// <summary>
        /// Removes the distance entry and its constrained point together so that neither is left
        /// without the other.
        /// </summary>
        private void RemoveStart()
        {
            RemoveEntry((uint)EntryTag.StartDistance, StartDistance);
            RemoveConstrainedPointByTag((int)TargetTag.StartConstrainedPoint);
        }
        private void RemoveEnd()
        {
            RemoveEntry((uint)EntryTag.EndDistance, EndDistance);
            RemoveConstrainedPointByTag((int)TargetTag.EndConstrainedPoint);
        }

        /// <summary>
        /// Brings the distance entries in line with distanceDefinition by adding, replacing or
        /// removing them, and records both methods. For an in-plan reference, each given start or
        /// end distance also gets a constrained point at that distance on the reference, with
        /// offset 0.
        /// </summary>
        public void SetDistanceDefinition(DistanceDefinition distanceDefinition, LinearEntity2d reference)
        {
            // A constant offset over the entire element needs no distance entries at all, so all
            // of them are dropped and the method returns early.
            if (OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset || 
                OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                if ((distanceDefinition.EndDistanceMethod == DistanceDefinitionMethod.EntireElement) &&
                    (distanceDefinition.StartDistanceMethod == DistanceDefinitionMethod.EntireElement))
                {
                    if (StartDistance != null)
                    {
                        RemoveStart();
                    }

                    if (EndDistance != null)
                    {
                        RemoveEnd();
                    }

                    if (EndLength != null)
                    {
                        RemoveEntry((uint)EntryTag.EndLength, EndLength);
                    }
                    StartDistanceMethod.Value = distanceDefinition.StartDistanceMethod;
                    EndDistanceMethod.Value = distanceDefinition.EndDistanceMethod;
                    return;
                }
            }

            // Update/add/remove based on options chosen
            if (distanceDefinition.EndDistanceMethod == DistanceDefinitionMethod.Calculated)
            {
                if (EndDistance != null)
                {
                    RemoveEnd();
                }
                if (EndLength != null)
                {
                    RemoveEntry((uint)EntryTag.EndLength, EndLength);
                }
            }
            else if (distanceDefinition.EndDistanceMethod == DistanceDefinitionMethod.GivenLength)
            {
                if (EndDistance != null)
                {
                    RemoveEnd();
                }
                if (EndLength == null)
                {
                    // The entry that ShallowCopy returns is stored, not the caller's own entry
                    // object.
                    AddEntry((uint)EntryTag.EndLength, distanceDefinition.EndLength.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.EndLength, EndLength, distanceDefinition.EndLength.ShallowCopy());
                }
            }
            else
            {
                if (EndLength != null)
                {
                    RemoveEntry((uint)EntryTag.EndLength, EndLength);
                }

                // Any end method other than EntireElement, Calculated or GivenLength lands here
                // and needs a stored end distance.
                if (distanceDefinition.EndDistanceMethod != DistanceDefinitionMethod.EntireElement)
                {
                    var distance = distanceDefinition.EndDistance.ShallowCopy() as DistanceAlongEntry;

                    if (EndDistance == null)
                    {
                        AddEntry((uint)EntryTag.EndDistance, distance);
                        // Constrained points are created only for an in-plan reference, at the
                        // point on its BaseGeometry at that distance with zero offset.
                        var refLine = reference as LinearEntity2dInPlan;
                        if (refLine != null)
                        {
                            var pt = reference.BaseGeometry.GetPointAtDistanceOffset(distance.Value, 0).Coordinates;
                            AddConstrainedPoint((int) TargetTag.EndConstrainedPoint, refLine, pt, distance.Parameter);
                        }
                    }
                    else
                    {
                        // On replacement the existing constrained point keeps its coordinates;
                        // only its distance parameter is rewired to the new entry.
                        ReplaceEntry((uint)EntryTag.EndDistance, EndDistance, distance);
                        var constrainedPoint = GetContrainedPoint((int)TargetTag.EndConstrainedPoint);
                        if (constrainedPoint != null)
                        {
                            constrainedPoint.SetDistanceParameter(distance.Parameter);
                        }
                        
                    }
                }
                else if (EndDistance != null)
                {
                    RemoveEnd();
                }
            }

            // An EntireElement or Calculated start is derived when building, so any stored start
            // distance and its point are removed.
            if (distanceDefinition.StartDistanceMethod == DistanceDefinitionMethod.EntireElement ||
                distanceDefinition.StartDistanceMethod == DistanceDefinitionMethod.Calculated)
            {
                if (StartDistance != null)
                {
                    RemoveStart();
                }
            }
            else
            {
                var distance = distanceDefinition.StartDistance.ShallowCopy() as DistanceAlongEntry;

                if (StartDistance == null)
                {
                    AddEntry((uint)EntryTag.StartDistance, distance);

                    var refLine = reference as LinearEntity2dInPlan;
                    if (refLine != null)
                    {
                        var pt = reference.BaseGeometry.GetPointAtDistanceOffset(distance.Value, 0).Coordinates;
                        AddConstrainedPoint((int) TargetTag.StartConstrainedPoint, refLine, pt, distance.Parameter);                        
                    }
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.StartDistance, StartDistance, distance);
                    var constrainedPoint = GetContrainedPoint((int)TargetTag.StartConstrainedPoint);
                    if (constrainedPoint != null)
                    {
                        constrainedPoint.SetDistanceParameter(distance.Parameter);
                    }
                }

            }

            // The methods are recorded last so that the builders see entries and methods that
            // match.
            StartDistanceMethod.Value = distanceDefinition.StartDistanceMethod;
            EndDistanceMethod.Value = distanceDefinition.EndDistanceMethod;
        }

        /// <summary>
        /// Makes the offset entries match the chosen method and records that method. Entries of the
        /// other methods are removed, except where a branch leaves them untouched.
        /// </summary>
        public void SetOffsetDefinition(OffsetDefinition offsetDefinition)
        {
            // For the unsigned method the start and end offsets are dropped. A Ratio is added or
            // replaced only when one is supplied; an existing one is otherwise left in place.
            if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                if (UnsignedOffset == null)
                {
                    AddEntry((uint)EntryTag.UnsignedOffset, offsetDefinition.UnsignedSingleOffset.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.UnsignedOffset, UnsignedOffset, offsetDefinition.UnsignedSingleOffset.ShallowCopy());
                }

                // The side is stored as the caller's option object, not copied into the existing
                // one.
                UnsignedOffsetSide = offsetDefinition.UnsignedSingleOffsetSide;

                if (StartOffset != null)
                {
                    RemoveEntry((uint)EntryTag.StartOffset, StartOffset);
                }
                if (EndOffset != null)
                {
                    RemoveEntry((uint)EntryTag.EndOffset, EndOffset);
                }
                if (offsetDefinition.Ratio != null)
                {
                    if (Ratio == null)
                    {
                        AddEntry((uint)EntryTag.Ratio, offsetDefinition.Ratio.ShallowCopy());
                    }
                    else
                    {
                        ReplaceEntry((uint)EntryTag.Ratio, Ratio, offsetDefinition.Ratio.ShallowCopy());
                    }
                }
                OffsetMethod.Value = offsetDefinition.OffsetMethod;
            }

            else if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.SingleOffset)
            {
                if (SingleOffset == null)
                {
                    AddEntry((uint)EntryTag.SingleOffset, offsetDefinition.SingleOffset.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.SingleOffset, SingleOffset, offsetDefinition.SingleOffset.ShallowCopy());
                }
                if (StartOffset != null)
                {
                    RemoveEntry((uint)EntryTag.StartOffset, StartOffset);
                }
                if (EndOffset != null)
                {
                    RemoveEntry((uint)EntryTag.EndOffset, EndOffset);
                }

                if (offsetDefinition.Ratio != null)
                {
                    if (Ratio == null)
                    {
                        AddEntry((uint)EntryTag.Ratio, offsetDefinition.Ratio.ShallowCopy());
                    }
                    else
                    {
                        ReplaceEntry((uint)EntryTag.Ratio, Ratio, offsetDefinition.Ratio.ShallowCopy());
                    }
                }
            }

            else if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.VariableOffset)
            {
                if (StartOffset == null)
                {
                    AddEntry((uint)EntryTag.StartOffset, offsetDefinition.StartOffset.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.StartOffset, StartOffset, offsetDefinition.StartOffset.ShallowCopy());
                }

                if (EndOffset == null)
                {
                    AddEntry((uint)EntryTag.EndOffset, offsetDefinition.EndOffset.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.EndOffset, EndOffset, offsetDefinition.EndOffset.ShallowCopy());
                }

                if (offsetDefinition.Ratio != null)
                {
                    if (Ratio == null)
                    {
                        AddEntry((uint)EntryTag.Ratio, offsetDefinition.Ratio.ShallowCopy());
                    }
                    else
                    {
                        ReplaceEntry((uint)EntryTag.Ratio, Ratio, offsetDefinition.Ratio.ShallowCopy());
                    }
                }
                else if (Ratio != null)
                {
                    RemoveEntry((uint)EntryTag.Ratio, Ratio);
                }
                
                if (SingleOffset != null)
                {
                    RemoveEntry((uint)EntryTag.SingleOffset, SingleOffset);
                }
            }
            // OffsetMethod == OffsetAndRatio
            // Use existing StartOffset, EndOffset and replace Ratio, then remove other offset entry
            if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.OffsetAndRatio)
            {
                if (StartOffset == null)
                {
                    AddEntry((uint)EntryTag.StartOffset, offsetDefinition.StartOffset.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.StartOffset, StartOffset, offsetDefinition.StartOffset.ShallowCopy());
                }

                // The end offset is optional for this method; whether it exists decides whether
                // ConstructTarget derives the end offset from the ratio or the span length from
                // the two offsets.
                if (offsetDefinition.EndOffset != null)
                {
                    if (EndOffset == null)
                    {
                        AddEntry((uint)EntryTag.EndOffset, offsetDefinition.EndOffset.ShallowCopy());
                    }
                    else
                    {
                        ReplaceEntry((uint)EntryTag.EndOffset, EndOffset, offsetDefinition.EndOffset.ShallowCopy());
                    }
                }
                else if (EndOffset != null)
                {
                    RemoveEntry((uint)EntryTag.EndOffset, EndOffset);
                }

                if (Ratio == null)
                {
                    AddEntry((uint)EntryTag.Ratio, offsetDefinition.Ratio.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.Ratio, Ratio, offsetDefinition.Ratio.ShallowCopy());
                }
            }
            // Runs for every method, so the unsigned branch's earlier assignment is repeated here.
            OffsetMethod.Value = offsetDefinition.OffsetMethod;
        }

        /// <summary>
        /// Only SingleOffset keeps the caller's spiral flag; every other listed method and a null
        /// definition force it to false. The spiralized argument is read only in the SingleOffset
        /// branch.
        /// </summary>
        public void SetSpiralized(OffsetDefinition offsetDefinition, BoolEntry spiralized)
        {
            if (offsetDefinition == null)
            {
                m_spiralized.Value = false;
                return;
            }
            
            if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                m_spiralized.Value = false;
            }
            else if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.SingleOffset)
            {
                m_spiralized.Value = spiralized.Value;
            }
            else if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.VariableOffset)
            {
                m_spiralized.Value = false;
            }
            else if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.OffsetAndRatio)
            {
                m_spiralized.Value = false;
            }
        }

        /// <summary>
        /// Returns the span length per unit of offset change. Example: StartOffset 2, endOffset 6,
        /// StartDistance 10, EndDistance 30 gives (30 - 10) / (6 - 2) = 5.
        /// </summary>
        public double GetRatio(double endOffset)
        {
            // A zero start offset short-circuits to 1 before any division is tried.
            if (StartOffset.Value == 0)
            {
                return 1;
            }

            // Equal offsets would make the divisor zero, so 0 is returned instead.
            if (endOffset == StartOffset.Value)
            {
                return 0;
            }

            if (EndDistance != null)
            {
                double startDistance = 0;
                // A missing start distance counts as 0, so EndDistance 30 with offsets 2 and 5
                // gives 30 / 3 = 10.
                if (StartDistance != null)
                {
                    startDistance = StartDistance.Value;
                }
                return (EndDistance.Value - startDistance) / (endOffset - StartOffset.Value);
            }
            else if (EndLength != null)
            {
                // With a GivenLength end, the stored length is the span: EndLength 30 with offsets
                // 2 and 5 gives 10.
                return (EndLength.Value / (endOffset - StartOffset.Value));
            }
            // Neither an end distance nor an end length is stored, so no ratio can be derived.
            return 0;
        }

        /// <summary>
        /// Tag the user data so that geometry can be correctly navigated.
        /// </summary>
        private LinearElement SetGeometryUserData(LinearElement elem)
        {
            if (elem is LinearComplex)
            {
                int pos = 1; // well known id for the first element of the complex
                return SetComplexGeometryUserData((LinearComplex) elem, ref pos);
            }

            return elem;
        }

        /// <summary>
        /// Rebuilds the complex while giving each leaf element a running number in depth-first
        /// order. Example: [A, [B, C], D] starting at pos 1 tags A=1, B=2, C=3, D=4. Nested
        /// complexes are rebuilt recursively, and pos is passed by ref so numbering continues
        /// across levels.
        /// </summary>
        private LinearElement SetComplexGeometryUserData(LinearComplex elem, ref int pos)
        {
            var elems = new List<LinearElement>();

            foreach (LinearElement e in elem)
            {
                var complex = e as LinearComplex;
                if (complex != null)
                {
                    elems.Add(SetComplexGeometryUserData(complex, ref pos));
                }
                else
                {
                    e.UserData = pos++;
                    elems.Add(e);
                }
            }

            // A closed complex is rebuilt as a ClosedLinearComplex so that closedness survives the
            // copy.
            if (elem is ILinearClosed)
            {
                return new ClosedLinearComplex(elems.ToArray());
            }

            return new LinearComplex(elems.ToArray());
        }

		/// <summary>
		/// Builds the target for OffsetAndRatio. The end offset is always derived from the start
		/// offset, the ratio and the span length, and any stored EndOffset is ignored. The local
		/// functions pick the geometry, the start distance and the end distance, and the result is
		/// clamped, swapped if needed, offset, and reversed back.
		/// </summary>
		private LinearElement ConstructTraget_OffsetAndRatio(LinearEntity2d reference)
		{
			Func<double, double> Abs = (double value) => { return Math.Abs(value); };
			// Negates a derived quantity when ReverseSolution.True is selected, and leaves it
			// unchanged otherwise.
			Func<double, double> applyReverse = ReverseSolution.True == SolutionSelection.Value ?
				(double value) => { return -value; } : (double value) => { return value; };

			// Picks the geometry to offset: the reference's own geometry when
			// m_doNotUseBaseOfInterval is set or it has no base entity, otherwise the base
			// entity's geometry, each as base or interval-extended according to GeometryType.
			Func<LinearElement> al = () =>
			{
				if (this.m_doNotUseBaseOfInterval || reference.BaseLinearEntity2d == null)
				{
					return m_offsetGeometryType.Value == OffsetGeometryType.BaseGeometryOnly ?
						reference.BaseGeometry : reference.BaseIntervalExtendedGeometry;
				}
				else
				{
					return m_offsetGeometryType.Value == OffsetGeometryType.BaseGeometryOnly ?
						reference.BaseLinearEntity2d.BaseGeometry :
						reference.BaseLinearEntity2d.BaseIntervalExtendedGeometry;
				}
			};


			// A derived start lies at 0, or at the full length when ReverseStatus is set; a given
			// start is converted from a base distance to an extended distance on the reference.
			Func<double, double> de = (double baseGeometryLength_) =>
			{
				// See if the start has been defined;
				if (this.StartDistanceMethod.Value == DistanceDefinitionMethod.EntireElement ||
					this.StartDistanceMethod.Value == DistanceDefinitionMethod.Calculated)
				{
					return this.ReverseStatus ? baseGeometryLength_ : 0;
				}
				else
				{
                    return reference.AdjustDistanceAlongBaseToDistanceAlongExtended(StartDistance.Value);
                }
			};


			// A GivenLength end runs from the start by EndLength. Example: start 10, length 30
			// gives 40, or 10 - 30 = -20 under ReverseSolution.True; under ReverseStatus the end
			// is length minus EndLength.
			Func<double, double, bool, double> df = (double baseGeometryLength_, double startDis_, bool reverse_) =>
			{

				if (EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement ||
					 EndDistanceMethod.Value == DistanceDefinitionMethod.Calculated)
					return ReverseStatus ? 0 : baseGeometryLength_;

				if (EndDistanceMethod.Value == DistanceDefinitionMethod.GivenLength)
					return ReverseStatus ? baseGeometryLength_ - EndLength.Value : startDis_ + applyReverse(EndLength.Value);

                return (EndDistance == null) ? 0 : reference.AdjustDistanceAlongBaseToDistanceAlongExtended(EndDistance.Value);
            };

			// The length is measured before tagging, on the geometry that al selected.
			LinearElement baseGeometry = al();
			var baseGeometryLength = baseGeometry.Length;
			baseGeometry = SetGeometryUserData(baseGeometry);

			var startDist = de(baseGeometryLength);
			var endDist = df(baseGeometryLength, startDist, ReverseSolution.True == SolutionSelection.Value);
			// A span of near-zero length produces no target, and this check runs before any
			// clamping.
			if (ComparisonHelpers.DistancesNearEqual(startDist, endDist))
				return null;

			var startOff = StartOffset.Value;
			// Example: startDist 10, endDist 50, startOff 2, ratio 20 gives 40 / 20 + 2 = 4, or -2
			// + 2 = 0 under ReverseSolution.True. A zero ratio keeps the offset constant.
			var endOff = new Func<double>(() =>
					{
						var ratio = Ratio.Value.DecimalRatio;
						if (0 == ratio)
							return startOff;
						// If either end is Calculated the span length counts as 0, so the end
						// offset equals the start offset.
						var distance = ((StartDistanceMethod.Value != DistanceDefinitionMethod.Calculated) &&
										(EndDistanceMethod.Value != DistanceDefinitionMethod.Calculated)) ?
									Abs(endDist - startDist) : 0;
						return applyReverse(distance / ratio) + startOff;
					})();

			// be sure the distances are within the min/max of the base complex
			if (startDist >= baseGeometryLength &&
				endDist > baseGeometryLength)
			{
				startDist = 0;
				endDist = baseGeometryLength;
			}

			if (endDist > baseGeometryLength) endDist = baseGeometryLength;
			if ((startDist > baseGeometryLength) ||
				(startDist < baseGeometry.StartPoint.DistanceAlong)) startDist = 0;

			// Interlocked.Exchange swaps in one step: endDist receives the old start and startDist
			// receives the old end, and the offsets are swapped the same way so each stays with
			// its distance.
			bool reverse = startDist > endDist;
			if (reverse)
			{
				startDist = Interlocked.Exchange(ref endDist, startDist);
				startOff = Interlocked.Exchange(ref endOff, startOff);
			}

			// A start still at or past the end of the geometry leaves nothing to offset.
			if (startDist >= baseGeometryLength) return null;

			LinearElement targetElem = null;
			if ((startDist >= 0) && (endDist <= baseGeometryLength))
			{
				// The spiralized builder is tried only for a complex with a near-constant offset;
				// otherwise, or if it returns null, the general variable offset is used.
				if ((baseGeometry is LinearComplex) && m_spiralized.Value &&
					ComparisonHelpers.DistancesNearEqual(startOff, endOff))
					targetElem = (baseGeometry as LinearComplex).GetOffsetElement(startOff, m_spiralized.Value, startDist, endDist);

				if (targetElem == null)
					targetElem = baseGeometry.GetVariableOffsetElement(startOff, endOff, startDist, endDist);
			}
			else
			{
				// Reached when startDist is negative, which the clamp above allows only when the
				// geometry's start point itself lies at a negative distance along.
				if ((baseGeometry is LinearComplex) && m_spiralized.Value &&
					ComparisonHelpers.DistancesNearEqual(startOff, endOff))
					targetElem = (baseGeometry as LinearComplex).GetOffsetElement(startOff, m_spiralized.Value, startDist, endDist);
				if (targetElem == null)
				{
					var extended = Helpers.ExtendElement(baseGeometry);
					// The extended element is offset only when both start and end distance entries
					// exist; otherwise targetElem stays null.
					if (StartDistance != null && EndDistance != null)
					{
						// Correct for Helpers.ExtendElement moving the origin of the cursor interval 
						// for the element to be offset to be at or before than the start of the first subelement
						var cursorDisplacement = extended.ProjectPointOnPerpendicular(baseGeometry.StartPoint.Coordinates).DistanceAlong;
						startDist += cursorDisplacement;
						endDist += cursorDisplacement;
						targetElem = extended.GetVariableOffsetElement(startOff, endOff, startDist, endDist);
					}
				}
			}

			// The swap above built the element from low to high distance, so it is reversed back
			// to follow the requested direction.
			if ((targetElem == null) || (!reverse))
				return targetElem;

			IReversible reversible = targetElem as IReversible;
			if (reversible != null)
			{
				reversible.Reverse();
				return targetElem;
			}
			else
			{
				// An element that cannot reverse itself is wrapped in a one-item complex, reversed
				// there, and taken back out as its first sub element.
				var comp = new LinearComplex(new LinearElement[] { targetElem });
				comp.Reverse();
				return comp.GetSubLinearElements()[0];
			}
		}

        /// <summary>
        /// Returns null instead of a zero-length element from every path, so callers can treat null
        /// as "no target".
        /// </summary>
        protected override LinearElement ConstructTarget()
        {
            // A start offset whose parameter is computed by an OffsetParameterByLinearEntity2dRule
            // means the offset is measured to a sub element, which the ref-sub path handles.
            if (StartOffset != null &&
                StartOffset.Parameter != null &&
                StartOffset.Parameter.Rule != null &&
                StartOffset.Parameter.Rule is OffsetParameterByLinearEntity2dRule)
            {
                var target = ConstructTargetFromRefSub();
                if (target == null || target.Length == 0)
                    return null;
                return target;
            }

            var alignment = this.LinearElementReference;
            if (alignment == null)
                return null;

            if (OffsetDefinitionMethod.OffsetAndRatio == OffsetMethod.Value)
            {
	            var target = ConstructTraget_OffsetAndRatio(alignment);
				if (target == null || target.Length == 0)
					return null;
	            return target;
            }

			// Same geometry choice as the local function al in ConstructTraget_OffsetAndRatio.
			var baseGeometry = m_offsetGeometryType.Value == OffsetGeometryType.BaseGeometryOnly ?
			                                    alignment.BaseGeometry : alignment.BaseIntervalExtendedGeometry;
            if (!m_doNotUseBaseOfInterval && alignment.BaseLinearEntity2d != null)
            {
                baseGeometry =  m_offsetGeometryType.Value == OffsetGeometryType.BaseGeometryOnly ? 
                                                    alignment.BaseLinearEntity2d.BaseGeometry :
                                                    alignment.BaseLinearEntity2d.BaseIntervalExtendedGeometry;
            }

            if (baseGeometry == null || baseGeometry.Length == 0)
                return null;

            LinearElement targetElem = null;
            // endOff starts at 1 so that the constant-offset product startOff * endOff equals
            // SingleOffset.Value when no side factor applies.
            double startOff = 0;
            double endOff = 1;
            double startDist = 0;
            double endDist = 0;
            double ratio;

            var baseGeometryLength = baseGeometry.Length;
			// -1 flips the GivenLength direction and the sign of a ratio-derived offset change
			// when ReverseSolution.True is selected.
			double adjustment = 1;

			if (SolutionSelection.Value == ReverseSolution.True)
		        adjustment = -1;

			// Tag the geometry to allow for target construction by UserData
			baseGeometry = SetGeometryUserData(baseGeometry);

			if (OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                startOff = OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset ? UnsignedOffset.AbsoluteOffset : SingleOffset.Value; 
                endOff = OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset ? 
                    UnsignedOffsetSide.Value == OffsetSide.Left ? -1 : 1 : 1;
            }
            else if (OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
            {
                startOff = SingleOffset.Value;
            }

            // Do constant offset options
            if ((OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset || OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset) &&
                (StartDistanceMethod.Value == DistanceDefinitionMethod.EntireElement &&
                    EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement))
            {
                var offset = startOff * endOff;
                targetElem = baseGeometry is LinearComplex ?
                    ((LinearComplex)baseGeometry).GetOffsetElement(offset, m_spiralized.Value) : baseGeometry.GetOffsetElement(offset);
                if (ReverseStatus && targetElem != null && targetElem is IReversible)
                    ((IReversible)targetElem).Reverse();
                return targetElem;
            }

            // Do see if the default start or end distances are set
            if (StartDistanceMethod.Value == DistanceDefinitionMethod.EntireElement ||
                StartDistanceMethod.Value == DistanceDefinitionMethod.Calculated)
            {
                startDist = this.ReverseStatus ? baseGeometryLength : 0;
            }
            else
            {
                // A given start is stored as a distance along the base geometry and converted to a
                // distance along the extended geometry before use.
                startDist = alignment.AdjustDistanceAlongBaseToDistanceAlongExtended(StartDistance.Value);
            }

            if (EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement ||
                EndDistanceMethod.Value == DistanceDefinitionMethod.Calculated)
            {
                endDist = this.ReverseStatus ? 0 : baseGeometryLength;
            }
            else if (EndDistanceMethod.Value == DistanceDefinitionMethod.GivenLength)
            {
                // Example: start 10 and EndLength 30 give 40, or 10 - 30 = -20 when adjustment is
                // -1. The later swap and clamp turn -20..10 into 0..10 when the geometry starts at
                // distance 0.
                endDist = this.ReverseStatus ? baseGeometryLength - EndLength.Value : startDist + EndLength.Value * adjustment;
            }
            else if (EndDistance != null)
            {
                endDist = alignment.AdjustDistanceAlongBaseToDistanceAlongExtended(EndDistance.Value);
            }
            
            // Near-equal start and end distances skip construction, so targetElem stays null.
            if (!ComparisonHelpers.DistancesNearEqual(startDist, endDist))
            {
                if (OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
                {
                    startOff = SingleOffset.Value;
                    endOff = SingleOffset.Value;
                }
                else if (OffsetMethod.Value == OffsetDefinitionMethod.OffsetAndRatio)
                {
                    double distance = 0;
                    startOff = StartOffset.Value;
                    endOff = startOff;
                    if (EndOffset != null)
                        endOff = EndOffset.Value;

                    // A Calculated end leaves distance at 0 here, because the span is derived from
                    // the offsets below.
                    if ((StartDistanceMethod.Value != DistanceDefinitionMethod.Calculated) &&
                        (EndDistanceMethod.Value != DistanceDefinitionMethod.Calculated))
                        distance = Math.Abs(endDist - startDist);

                    ratio = Ratio.Value.DecimalRatio;
                    if (Math.Abs(ratio) > 0)
                    {
                        if (EndOffset == null)
                            endOff = distance * adjustment / ratio + startOff;
                        else
                        {
                            // With both offsets known the ratio fixes the span length. Example:
                            // ratio 20 and offsets 2 and 5 give 60, so a Calculated start becomes
                            // endDist - 60, or a Calculated end becomes startDist + 60; the sign
                            // follows adjustment.
                            distance = Math.Abs(ratio * (endOff - startOff));
                            if (StartDistanceMethod.Value == DistanceDefinitionMethod.Calculated)
                                startDist = endDist - distance * adjustment;
                            else if (EndDistanceMethod.Value == DistanceDefinitionMethod.Calculated)
                                endDist = startDist + distance * adjustment;
                        }
                    }
                }
                else
                {
                    // The remaining methods take both offsets from their stored entries.
                    startOff = StartOffset.Value;
                    endOff = EndOffset.Value;
                }

                // Start and end are swapped, with their offsets, so that the offset is built from
                // low to high distance; reverse restores the direction afterwards.
                bool reverse = false;
                if (startDist > endDist)
                {
                    var distance = startDist;
                    var offset = startOff;

                    startDist = endDist;
                    startOff = endOff;

                    endDist = distance;
                    endOff = offset;

                    reverse = true;
                }

                // Be sure the distances are within the min/max of the base complex
                if (startDist >= baseGeometryLength &&
                    endDist > baseGeometryLength)
                {
                    startDist = 0;
                    endDist = baseGeometryLength;
                }
                if (endDist > baseGeometryLength) endDist = baseGeometryLength;
                if ((startDist > baseGeometryLength) ||
                    (startDist < baseGeometry.StartPoint.DistanceAlong)) startDist = 0;

                if (startDist >= baseGeometryLength) return null;

                if ((startDist >= 0) && (endDist <= baseGeometryLength))
                {
                    if ((baseGeometry is LinearComplex) && m_spiralized.Value &&
                        ComparisonHelpers.DistancesNearEqual(startOff, endOff))
                        targetElem = (baseGeometry as LinearComplex).GetOffsetElement(startOff, m_spiralized.Value, startDist, endDist);

                    if (targetElem == null)
                        targetElem = baseGeometry.GetVariableOffsetElement(startOff, endOff, startDist, endDist);
                }
                else
                {
                    // Reached when startDist is negative; the extended geometry covers distances
                    // before the first sub element.
                    if ((baseGeometry is LinearComplex) && m_spiralized.Value &&
                        ComparisonHelpers.DistancesNearEqual(startOff, endOff))
                        targetElem = (baseGeometry as LinearComplex).GetOffsetElement(startOff, m_spiralized.Value, startDist, endDist);
                    if (targetElem == null)
                    {
                        var extended = Helpers.ExtendElement(baseGeometry);
						if (StartDistance != null && EndDistance != null)
						{
							// Correct for Helpers.ExtendElement moving the origin of the cursor interval 
							// for the element to be offset to be at or before than the start of the first subelement
							var cursorDisplacement = extended.ProjectPointOnPerpendicular(baseGeometry.StartPoint.Coordinates).DistanceAlong;
							startDist += cursorDisplacement;
							endDist += cursorDisplacement;
							targetElem = extended.GetVariableOffsetElement(startOff, endOff, startDist, endDist);
						}
					}
                }

                // A null result stays null, so a span that could not be built is not reversed.
                if (reverse)
                {
                    var reversible = targetElem as IReversible;
                    
                    if (reversible != null)
                    {
                        reversible.Reverse();
                    }
                    else
                    if (targetElem != null)
                    {
                        var comp = new LinearComplex(new LinearElement[] { targetElem });
                        comp.Reverse();

                        targetElem = comp.GetSubLinearElements()[0];
                    }
                }
            }

            return targetElem;
        }

        /// <summary>
        /// Builds the target against a sub element: distances are measured along the main
        /// reference, converted to points, and projected onto the sub element, and the offset is
        /// then taken from the sub element's geometry.
        /// </summary>
        private LinearElement ConstructTargetFromRefSub()
        {
            var refAlignment = this.LinearElementReference;
            // The sub element comes from the rule that computes the start offset parameter, which
            // is the same condition ConstructTarget checked before calling here.
            var refSubAlignment = (StartOffset.Parameter.Rule as OffsetParameterByLinearEntity2dRule).ReferenceElement;
            if (refAlignment == null || refSubAlignment == null)
                return null;

            // Registers the sub element the first time this path runs, so
            // SubLinearElementReference and GetLinear2dReferenceInterest can see it.
            if (SubLinearElementReference == null)
                AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedSubElement, refSubAlignment);

            // This path always uses interval-extended geometry, whatever GeometryType says.
            var baseGeometry = refAlignment.BaseIntervalExtendedGeometry;
            if (!m_doNotUseBaseOfInterval && refAlignment.BaseLinearEntity2d != null)
                baseGeometry = refAlignment.BaseLinearEntity2d.BaseIntervalExtendedGeometry;

            var refSubGeometry = refSubAlignment.BaseIntervalExtendedGeometry;
            if (!m_doNotUseBaseOfInterval && refSubAlignment.BaseLinearEntity2d != null)
                refSubGeometry = refSubAlignment.BaseLinearEntity2d.BaseIntervalExtendedGeometry;            
            
            LinearElement targetElem = null;
            double startOff = 0;
            double endOff = 1;
            double startDist = 0;
            double endDist = 0;

            var baseGeometryLength = baseGeometry.Length;
			var refSubGeometryLength = refSubGeometry.Length;

			// Tag the geometry to allow for target construction by UserData
			baseGeometry = SetGeometryUserData(baseGeometry);
			// Both geometries are tagged, so the sub geometry's pieces carry the position numbers
			// that GetValidGeometryTags later reads.
			refSubGeometry = SetGeometryUserData(refSubGeometry);

			if (OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                startOff = OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset ? UnsignedOffset.AbsoluteOffset : SingleOffset.Value;
                endOff = OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset ?
                    UnsignedOffsetSide.Value == OffsetSide.Left ? -1 : 1 : 1;
            }
            else if (OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
            {
                startOff = SingleOffset.Value;
            }

            // Do constant offset options
            if ((OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset || OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset) &&
                (StartDistanceMethod.Value == DistanceDefinitionMethod.EntireElement &&
                    EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement))
            {
                var offset = startOff * endOff;
                // A constant offset over the entire element is taken from the sub geometry alone,
                // without the spiral flag.
                targetElem = refSubGeometry.GetOffsetElement(offset);
                if (ReverseStatus && targetElem != null && targetElem is IReversible)
                    ((IReversible)targetElem).Reverse();
                return targetElem;
            }

            // Do see it the default start or end distances are set
            if (StartDistanceMethod.Value == DistanceDefinitionMethod.EntireElement ||
                StartDistanceMethod.Value == DistanceDefinitionMethod.Calculated)
                startDist = this.ReverseStatus ? baseGeometryLength : 0;
            else
                startDist = StartDistance.Value;

            if (EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement ||
                EndDistanceMethod.Value == DistanceDefinitionMethod.Calculated)
                endDist = this.ReverseStatus ? 0 : baseGeometryLength;
            else if (EndDistanceMethod.Value == DistanceDefinitionMethod.GivenLength)
			{
                endDist = this.ReverseStatus ? baseGeometryLength - EndLength.Value : startDist + EndLength.Value;
			}
            else
                endDist = EndDistance.Value;

            if (!ComparisonHelpers.DistancesNearEqual(startDist, endDist))
            {
                if (OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset &&
                    (StartDistanceMethod.Value == DistanceDefinitionMethod.GivenDistance ||
                    EndDistanceMethod.Value == DistanceDefinitionMethod.GivenDistance))
                {
                    startOff = SingleOffset.Value;
                    endOff = SingleOffset.Value;
                }
                else if (OffsetMethod.Value == OffsetDefinitionMethod.OffsetAndRatio)
                {
                    startOff = StartOffset.Value;
                    endOff = startOff;
                    var ratio = Ratio.Value.DecimalRatio;

                    // Algebraically (endDist - startDist) / ratio + startOffset. Example: span 40,
                    // ratio 20, start offset 2 gives 4.
                    if (Math.Abs(ratio) > 0)
                        endOff = (endDist - startDist + ratio * StartOffset.Value) / ratio;
                }
                else
                {
                    startOff = StartOffset.Value;
                    endOff = EndOffset.Value;
                }

                bool reverse = false;

                // Be sure the distances are within the min/max of the base geometry
                if (startDist >= baseGeometryLength &&
                    endDist > baseGeometryLength)
                {
                    startDist = 0;
                    endDist = baseGeometryLength;
                }
                if (endDist > baseGeometryLength) endDist = baseGeometryLength;
                if ((startDist > baseGeometryLength) ||
                    (startDist < baseGeometry.StartPoint.DistanceAlong)) startDist = 0;

                // Here the swap happens after clamping, whereas ConstructTarget swaps before it.
                if (startDist > endDist)
                {
                    var swapDist = startDist;
                    var swapOffest = startOff;

                    startDist = endDist;
                    startOff = endOff;

                    endDist = swapDist;
                    endOff = swapOffest;

                    reverse = true;
                }

                if (startDist >= baseGeometryLength) return null;

                // Spans that still start before 0 build nothing on this path.
                if ((startDist >= 0) && (endDist <= baseGeometryLength))
                {
                    // Get pt at distance on base geometry
                    DPoint3d pt = new DPoint3d();
                    // Each end distance on the main reference becomes a point on it, and that
                    // point's perpendicular projection onto the sub geometry gives the matching
                    // distance along the sub element.
                    pt = baseGeometry.GetPointAtDistanceOffset(startDist, 0).Coordinates;
                    // Get distance on sub geometry
                    startDist = refSubGeometry.ProjectPointOnPerpendicular(pt).DistanceAlong;
                    pt = baseGeometry.GetPointAtDistanceOffset(endDist, 0).Coordinates;
                    endDist = refSubGeometry.ProjectPointOnPerpendicular(pt).DistanceAlong;
                    targetElem = refSubGeometry.GetVariableOffsetElement(startOff, endOff, startDist, endDist);
                }

                if (reverse)
                {
                    var reversible = targetElem as IReversible;
                    
                    if (reversible != null)
                    {
                        reversible.Reverse();
                    }
                    else if (targetElem != null)
					{
						// This runs only when a target element was built, so an out of range
						// span stays null.
						var comp = new LinearComplex(new LinearElement[] { targetElem });
						comp.Reverse();

						targetElem = comp.GetSubLinearElements()[0];
					}
                }
            }
            return targetElem;
        }

        #endregion

        #region IGeometryTagProvider Members
        /// <summary>
        /// Maps each leaf of the constructed target to a tag of the reference geometry through the
        /// position numbers that SetGeometryUserData stored in UserData. Returns null when the
        /// reference, its geometry or its tag list is missing, or when a number has no matching
        /// source index.
        /// </summary>
        private List<GeometryTagBucket> GetValidGeometryTags()
        {
			Log.debug(GetType() + "GetValidGeometryTags");
            if (LinearElementReference == null)
            {
                return null;
            }

            if (LinearElementReference.BaseGeometry == null)
            {
                return null;

            }

            List<GeometryTagBucket> refComponents = LinearElementReference.GetValidGeometryTags(LinearElementReference.BaseGeometry);

            List<GeometryTagBucket> components = new List<GeometryTagBucket>();

            if (refComponents == null)
            {
                return null;
            }

            // The target is rebuilt here only to inspect its pieces; a result that is not a
            // LinearComplex falls back to the reference's tags.
            LinearComplex constructTarget = ConstructTarget() as LinearComplex;

            // A reference with a single component needs no mapping, so its tags are returned as
            // they are.
            if (constructTarget == null || refComponents.Count == 1)
                return refComponents;

            int tagIndex = 0;

            foreach (var elt in constructTarget.GetNestedSubLinearElements())
            {
                // A nonzero UserData is a position number from the reference geometry; zero marks
                // a piece that came from no reference element and becomes a gap tag.
                if (elt.UserData != 0)
                {
                    int index = GeometryTag.GetIndexInListFromSourceIndex(refComponents, (int)elt.UserData);
                    if (index == -1)
					{
						Log.debug("Tag (0) not found", (int)elt.UserData);
                        return null;
					}
					// Output buckets are numbered from 1 in the target's nested order, independent
					// of the source index.
					components.Add(new GeometryTagBucket(++tagIndex, refComponents[index].GeometryTag));
                }
                else
                {
                    // Geometry is not referenced so it must be a generated gap
                    GeometryTag gapTag = GeometryTag.CreateGap();
                    components.Add(new GeometryTagBucket(++tagIndex, gapTag));
                }
            }

            GeometryTag.Log(components, Log);

            return components;
        }

        /// <summary>
        /// IGeometryTag custom GetValidGeometryTags implementation to query the rule
        /// about which tags should be associated with create elements. IT must return the same
        /// tags as would the geometry of these components.
        /// </summary>
        /// <returns>Returns a list of valid tags for this element</returns>
        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags()
        {
            // The explicit interface member forwards to the private implementation so the method
            // is not public on the class.
            return GetValidGeometryTags();
        }

        /// <summary>
        /// IGeometryTag custom GetGeometryFromTag implementation to query the rule
        /// about the logical geometry of the element identified by the tag.
        /// </summary>
        /// <param name="tag">Identifier to the logical sub component to return the geometry for.</param>
        /// <returns>Returns the LinearElement for the geometry associated with the supplied geometry tag.</returns>
        LinearElement IGeometryTagProvider.GetGeometryFromTag(GeometryTag tag)
        {
            // A complex target is resolved through the tag list and its sub components; otherwise
            // only a "BASE" tag, or a "BASE" root tag when a single component exists, returns the
            // whole geometry.
            var cmp = GetValidGeometryTags();
            LinearComplex linComp = TargetLinearEntity.BaseGeometry as LinearComplex;
            if (linComp != null)
            {
				// See if we need to look at one of the sub components
                return GeometryTag.GetGeometryFromTag(tag, GetValidGeometryTags(), linComp);
            }

			// The target is not a linear complex - see if the tag is the base tag which always defines the entire geometry
			if (tag.Name == "BASE" || (cmp.Count == 1 && tag.RootName == "BASE"))
				return TargetLinearEntity.BaseGeometry;

            return null;
        }
        #endregion

        #region Override methods for checking interest level in 2D reference entities

		/// <summary>
		/// Reports interval geometry only for the main or sub reference and only when GeometryType
		/// is IntervalExtendedGeometry; every other entity is left to the base class.
		/// </summary>
		protected override GeometricEntityReferencingRule.Linear2dReferenceInterest 
                                GetLinear2dReferenceInterest(LinearEntity2d entity)
        {
            if (entity == LinearElementReference
                || entity == SubLinearElementReference)
            {
                if (m_offsetGeometryType.Value == OffsetGeometryType.IntervalExtendedGeometry)
                {
                    return Linear2dReferenceInterest.IntervalGeometry;

                }
                else return Linear2dReferenceInterest.BaseGeometryOnly;
            }
            else
                return base.GetLinear2dReferenceInterest(entity); 
        }
        #endregion

        /// <summary>
        /// The only integrity check is that the main reference is present.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (LinearElementReference == null)
                report.AddLog(true, this, " : Missing LinearElementReference.");

        }
        /// <summary>
        /// Every DistanceAlongEntry, such as the start and end distances, is reported inactive; all
        /// other entries are active.
        /// </summary>
        protected override bool IsEntryActive(Entry entry)
        {
            if (entry as DistanceAlongEntry != null)
                return false;
            else
            return true;
        }
    }
}
