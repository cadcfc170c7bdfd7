/*
 * Builds a profile element that runs at a vertical offset from a referenced profile element. The
 * result can cover all of the reference or only a stretch of it, and the offset can stay constant
 * or change from start to end. Constructors register the reference and store the offset and
 * distance parameters as tagged entries, either through SetOffsetDefinition and
 * SetDistanceDefinition or directly. They record the chosen methods in option fields, then call
 * the base CreateGeometry or UpdateGeometry. ConstructTarget reads those entries and options back,
 * clips the reference to the stretch and offsets it. SetOffsetDefinition has to run before
 * SetDistanceDefinition, because the latter reads OffsetMethod to decide whether the distance
 * entries are dropped.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;

#pragma warning disable 1591

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    ///     target = referenceProfile.GetVaraibleOffset(startOffset, endOffset)
    /// </summary>
    public class ProfileElemToProfileElemVariableOffsetRule : BaseProfileEntityRule
    {
        #region Enums
        /// <summary>
        ///     Entry tags
        /// <remarks>Order is important; don't modify unless DB save update will be added as well.</remarks>
        /// </summary>
        public enum EntryTag
        {
            /// <summary>
            /// Each value is the key under which AddEntry stores one parameter and GetEntry reads
            /// it back in the typed properties below. EndDistance and EndLength are kept mutually
            /// exclusive by SetDistanceDefinition.
            /// </summary>
            StartDistance = 0,
            StartOffset = 1,
            EndDistance = 2,
            EndOffset = 3,
            Ratio = 4,
            StartPoint = 5,
            EndPoint = 6,
            UnsignedOffset = 7,
            SingleOffset = 8,
            EndLength = 9
        }

        /// <summary>
        ///     Reference tags
        /// <remarks>Order is important; don't modify unless DB save update will be added as well.</remarks>
        /// </summary>
        private enum ReferenceTag
        {
            /// <summary>
            /// Reference keys 10 and 11 do not overlap any entry tag value.
            /// </summary>
            ReferencedElement = 10,
            ReferencedSubElement = 11
        }
        #endregion Enums

        #region private member

        /// <summary>
        /// The distance and offset methods are plain option fields, not tagged entries.
        /// ConstructTarget branches on them, so both definition setters also write the matching
        /// method values.
        /// </summary>
        private OptionEntry<DistanceDefinitionMethod> m_startDistanceMethod =
            new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);

        private OptionEntry<DistanceDefinitionMethod> m_endDistanceMethod =
            new OptionEntry<DistanceDefinitionMethod>(DistanceDefinitionMethod.EntireElement);

        /// <summary>
        /// SingleOffset combined with EntireElement at both ends is the case in which
        /// SetDistanceDefinition drops every distance entry and ConstructTarget offsets the whole
        /// reference.
        /// </summary>
        private OptionEntry<OffsetDefinitionMethod> m_offsetMethod =
            new OptionEntry<OffsetDefinitionMethod>(OffsetDefinitionMethod.SingleOffset);

        /// <summary>
        /// The side is consulted only for UnsignedSingleOffset: Left gives factor -1 and any other
        /// side gives +1. SetOffsetDefinition replaces this object with the definition's own.
        /// </summary>
        private OptionEntry<OffsetSide> m_offsetSide = new OptionEntry<OffsetSide>(OffsetSide.Left);
        /// <summary>
        /// When set to ReverseSolution.True, ConstructTarget flips the direction in which a
        /// GivenLength end is measured from the start.
        /// </summary>
        private OptionEntry<ReverseSolution> m_solutionSelection = new OptionEntry<ReverseSolution>(ReverseSolution.False);

        #endregion

        /// <summary>
        /// Leaves the rule without a reference or entries and with the default options. The static
        /// Create exposes it within the assembly.
        /// </summary>
        protected ProfileElemToProfileElemVariableOffsetRule()
        {
        }

        internal static ProfileElemToProfileElemVariableOffsetRule Create()
        {
            return new ProfileElemToProfileElemVariableOffsetRule();
        }

        /// <summary>
        ///     Constructor to create a new geometry for the target profile element
        /// </summary>
        /// <param name="civilModel">The civil model</param>
        /// <param name="reference">The referenceGeometry </param>
        /// <param name="offsetDefinition">The offset</param>
        /// <param name="targetIsOwned">Target entity is owned by civil model</param>
        public ProfileElemToProfileElemVariableOffsetRule(CivilModel civilModel,
            ProfileEntity reference,
            ProfileOffsetDefinition offsetDefinition, BaseProfileEntityFactory factory, bool targetIsOwned)
            : base(civilModel)
        {
            // The reference is registered first, then the offset entries, then the distance
            // entries. SetDistanceDefinition reads the OffsetMethod that SetOffsetDefinition has
            // just set, and all three must be in place before the geometry is built.
            AddMandatoryReferenceEntity((uint) ReferenceTag.ReferencedElement, reference);

            SetOffsetDefinition(offsetDefinition);

            // A fresh DistanceDefinition with its own default methods is applied, so both distance
            // method options come from it. Unless the whole-element single-offset case applies,
            // its StartDistance and end entries are copied in.
            var defualtBoundary = new DistanceDefinition();

            SetDistanceDefinition(defualtBoundary);

            CreateGeometry(factory, targetIsOwned);
        }

        /// <summary>
        ///     Constructor to update an existing geometry
        /// </summary>
        /// <param name="civilModel">The civil model</param>
        /// <param name="target">The target entity</param>
        /// <param name="reference">The referenceGeometry</param>
        /// <param name="targetIsOwned">Target entity is owned by civil model</param>
        public ProfileElemToProfileElemVariableOffsetRule(CivilModel civilModel,
            ProfileEntity reference,
            ProfileOffsetDefinition offsetDefinition, ProfileEntity target, bool targetIsOwned)
            : base(civilModel, target, targetIsOwned)
        {
            // Same setup as the creating constructor, but the base constructor receives an
            // existing target, and UpdateGeometry rebuilds that target instead of creating a new
            // one.
            AddMandatoryReferenceEntity((uint) ReferenceTag.ReferencedElement, reference);

            SetOffsetDefinition(offsetDefinition);

            var defualtBoundary = new DistanceDefinition();

            SetDistanceDefinition(defualtBoundary);

            UpdateGeometry();
        }

        /// <summary>
        ///     Constructor to create a new geometry for the target profile element
        /// </summary>
        /// <param name="civilModel">The civil model</param>
        /// <param name="reference">The referenceGeometry </param>
        /// <param name="offsetDefinition">The offset</param>
        /// <param name="distanceDefinition">find existing distanceDefinition from offsetDefinition:OffsetDefinitionMethod method</param>
        public ProfileElemToProfileElemVariableOffsetRule(CivilModel civilModel,
            ProfileEntity reference,
            ProfileOffsetDefinition offsetDefinition,
            DistanceDefinition distanceDefinition, BaseProfileEntityFactory factory)
            : base(civilModel)
        {
            // Uses the caller's distance definition and always creates a target that the civil
            // model does not own.
            AddMandatoryReferenceEntity((uint) ReferenceTag.ReferencedElement, reference);

            SetOffsetDefinition(offsetDefinition);

            SetDistanceDefinition(distanceDefinition);

            CreateGeometry(factory, false);
        }


        /// <summary>
        ///     Constructor to create a new geometry for the target profile element
        /// </summary>
        /// <param name="civilModel">The civil model</param>
        /// <param name="reference">The referenceGeometry </param>
        /// <param name="offsetDefinition">The offset</param>
        /// <param name="distanceDefinition">find existing distanceDefinition from offsetDefinition:OffsetDefinitionMethod method</param>
        public ProfileElemToProfileElemVariableOffsetRule(CivilModel civilModel,
            ProfileEntity reference,
            ProfileOffsetDefinition offsetDefinition,
            DistanceDefinition distanceDefinition,
            OptionEntry<ReverseSolution> reverseSolution, BaseProfileEntityFactory factory)
            : base(civilModel)
        {
            AddMandatoryReferenceEntity((uint) ReferenceTag.ReferencedElement, reference);

            SetOffsetDefinition(offsetDefinition);

            SetDistanceDefinition(distanceDefinition);

            // The caller's ReverseSolution option replaces the default before CreateGeometry, so
            // ConstructTarget sees it when measuring a GivenLength end.
            m_solutionSelection = reverseSolution;

            CreateGeometry(factory, false);
        }

        /// <summary>
        ///     Constructor to create a new geometry for the target profile element
        /// </summary>
        /// <param name="civilModel">The civil model</param>
        /// <param name="reference">The referenceGeometry </param>
        /// <param name="offsetDefinition">The offset</param>
        /// <param name="distanceDefinition">find existing distanceDefinition from offsetDefinition:OffsetDefinitionMethod method</param>
        /// <param name="targetIsOwned">Target entity is owned by civil model</param>
        public ProfileElemToProfileElemVariableOffsetRule(CivilModel civilModel,
            ProfileEntity reference,
            ProfileOffsetDefinition offsetDefinition,
            DistanceDefinition distanceDefinition, BaseProfileEntityFactory factory, bool targetIsOwned)
            : base(civilModel)
        {
            // Like the previous constructors, but the caller chooses whether the civil model owns
            // the new target.
            AddMandatoryReferenceEntity((uint) ReferenceTag.ReferencedElement, reference);

            SetOffsetDefinition(offsetDefinition);

            SetDistanceDefinition(distanceDefinition);

            CreateGeometry(factory, targetIsOwned);
        }

        /// <summary>
        ///     Constructor to create a new <see cref="ProfileElement" /> for the target element
        /// </summary>
        /// <param name="civilModel">The civil model</param>
        /// <param name="reference">The reference element</param>
        /// <param name="startDistanceEntry">The start distance entry</param>
        /// <param name="startOffsetEntry">The start offset entry</param>
        /// <param name="endDistanceEntry">The end distance entry</param>
        /// <param name="endOffsetEntry">The end offset entry</param>
        public ProfileElemToProfileElemVariableOffsetRule(CivilModel civilModel,
            ProfileEntity reference,
            DistanceAlongEntry startDistanceEntry,
            DeltaZEntry startOffsetEntry,
            DistanceAlongEntry endDistanceEntry,
            DeltaZEntry endOffsetEntry, BaseProfileEntityFactory factory)
            : base(civilModel)
        {
            // Entries are added directly rather than through the definition setters, so no Ratio,
            // SingleOffset or EndLength entry is stored.
            AddMandatoryReferenceEntity((uint) ReferenceTag.ReferencedElement, reference);

            AddEntry((uint) EntryTag.StartDistance, startDistanceEntry);

            AddEntry((uint) EntryTag.StartOffset, startOffsetEntry);

            AddEntry((uint) EntryTag.EndDistance, endDistanceEntry);

            AddEntry((uint) EntryTag.EndOffset, endOffsetEntry);

            // Value is assigned on the existing option objects, so ConstructTarget reads the
            // StartDistance, EndDistance, StartOffset and EndOffset entries just added.
            StartDistanceMethod.Value = DistanceDefinitionMethod.GivenDistance;

            EndDistanceMethod.Value = DistanceDefinitionMethod.GivenDistance;

            OffsetMethod.Value = OffsetDefinitionMethod.VariableOffset;

            CreateGeometry(factory, false);
        }

        /// <summary>
        ///     Constructor to update an existing <see cref="ProfileElement" />
        /// </summary>
        /// <param name="civilModel">The civil model</param>
        /// <param name="target">The target</param>
        /// <param name="reference">The reference</param>
        /// <param name="startDistanceEntry">The start distance entry</param>
        /// <param name="startOffsetEntry">The start offset entry</param>
        /// <param name="endDistanceEntry">The end distance entry</param>
        /// <param name="endOffsetEntry">The end offset entry</param>
        public ProfileElemToProfileElemVariableOffsetRule(CivilModel civilModel,
            ProfileEntity reference,
            DistanceAlongEntry startDistanceEntry,
            DeltaZEntry startOffsetEntry,
            DistanceAlongEntry endDistanceEntry,
            DeltaZEntry endOffsetEntry,
            ProfileEntity target)
            : base(civilModel, target, false)
        {
            // Update counterpart of the previous constructor: it uses the same entries and
            // methods, passes an existing, unowned target to the base, and rebuilds it with
            // UpdateGeometry.
            AddMandatoryReferenceEntity((uint) ReferenceTag.ReferencedElement, reference);

            AddEntry((uint) EntryTag.StartDistance, startDistanceEntry);

            AddEntry((uint) EntryTag.StartOffset, startOffsetEntry);

            AddEntry((uint) EntryTag.EndDistance, endDistanceEntry);

            AddEntry((uint) EntryTag.EndOffset, endOffsetEntry);

            StartDistanceMethod.Value = DistanceDefinitionMethod.GivenDistance;

            EndDistanceMethod.Value = DistanceDefinitionMethod.GivenDistance;

            OffsetMethod.Value = OffsetDefinitionMethod.VariableOffset;

            UpdateGeometry();
        }
        /// <summary>
        ///     Get/Sets the solution selection
        /// </summary>
        public OptionEntry<ReverseSolution> SolutionSelection
        {
            get { return m_solutionSelection; }
            set { m_solutionSelection = value; }
        }
        #region Public properties

        /// <summary>
        ///     Gets the start point
        /// </summary>
        public PointEntry StartPoint => (PointEntry) GetEntry((uint) EntryTag.StartPoint);

        /// <summary>
        ///     Gets the end point
        /// </summary>
        public PointEntry EndPoint => (PointEntry) GetEntry((uint) EntryTag.EndPoint);

        /// <summary>
        ///     Gets the start distance
        /// </summary>
        public DistanceAlongEntry StartDistance => (DistanceAlongEntry) GetEntry((uint) EntryTag.StartDistance);

        /// <summary>
        ///     Gets the start offset
        /// </summary>
        public DeltaZEntry StartOffset => (DeltaZEntry) GetEntry((uint) EntryTag.StartOffset);

        /// <summary>
        /// SingleOffset and UnsignedOffset are filled only for their own offset methods. The
        /// setters treat a null result from any of these getters as no entry stored, and choose
        /// AddEntry or ReplaceEntry accordingly.
        /// </summary>
        public DeltaZEntry SingleOffset => (DeltaZEntry) GetEntry((uint) EntryTag.SingleOffset);
        public DeltaZEntry UnsignedOffset => (DeltaZEntry) GetEntry((uint) EntryTag.UnsignedOffset);
        /// <summary>
        ///     Gets the end distance
        /// </summary>
        public DistanceAlongEntry EndDistance => (DistanceAlongEntry) GetEntry((uint) EntryTag.EndDistance);

        /// <summary>
        /// EndLength holds the end as a length measured from the start and is present only when the
        /// end method is GivenLength.
        /// </summary>
        public DistanceEntry EndLength => (DistanceEntry) GetEntry((uint) EntryTag.EndLength);

        /// <summary>
        ///     Gets the end offset
        /// </summary>
        public DeltaZEntry EndOffset => (DeltaZEntry) GetEntry((uint) EntryTag.EndOffset);

        /// <summary>
        ///     Gets the ratio
        /// </summary>
        public RatioEntry Ratio => (RatioEntry) GetEntry((uint) EntryTag.Ratio);

        /// <summary>
        ///     Get/Sets the Offset method
        /// </summary>
        public OptionEntry<OffsetDefinitionMethod> OffsetMethod
        {
            get { return m_offsetMethod; }
            set { m_offsetMethod = value; }
        }

        public OptionEntry<OffsetSide> UnsignedOffsetSide { get { return m_offsetSide; } set { m_offsetSide = value; } }

        /// <summary>
        ///     Get/Sets the start distance method
        /// </summary>
        public OptionEntry<DistanceDefinitionMethod> StartDistanceMethod
        {
            get { return m_startDistanceMethod; }
            set { m_startDistanceMethod = value; }
        }

        /// <summary>
        ///     Get/Sets the end distance method
        /// </summary>
        public OptionEntry<DistanceDefinitionMethod> EndDistanceMethod
        {
            get { return m_endDistanceMethod; }
            set { m_endDistanceMethod = value; }
        }

        /// <summary>
        ///     Gets the linear element reference
        /// </summary>
        public ProfileEntity LinearElementReference => GetReferenceEntity<ProfileEntity>((uint) ReferenceTag.ReferencedElement);

        /// <summary>
        ///     Gets the sub-linear element reference, for example a station point element.
        /// </summary>
        public ProfileEntity SubLinearElementReference =>
            GetReferenceEntity<ProfileEntity>((uint) ReferenceTag.ReferencedSubElement);

        /// <summary>
        ///     Get the logger
        /// </summary>
        private Bentley.Logging.ILogger Log
        {
            get
            {
                // Creates the logger on first access, named after the runtime type, and caches it
                // in m_logger.
                if (m_logger == null)
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                return m_logger;
            }
        }

        #endregion

        #region Public methods

        /// <summary>
        ///     Set the geometry.
        /// </summary>
        /// <param name="referenceElement">The linear element reference.</param>
        public void SetReferenceGeometry(ProfileEntity referenceElement)
        {
            // Swaps the stored reference for the new element under the same tag and rebuilds the
            // target at once.
            ReplaceReferenceEntity((uint) ReferenceTag.ReferencedElement, LinearElementReference,
                referenceElement);

            UpdateGeometry();
        }

        /// <summary>
        ///     Set the start and end distance definition
        /// </summary>
        /// <param name="distanceDefinition">The distance definition</param>
        public void SetDistanceDefinition(DistanceDefinition distanceDefinition)
        {
            // A whole-element single or unsigned offset needs no distances. All three distance
            // entries are removed and only the method options are stored, matching the shortcut at
            // the top of ConstructTarget.
            if (OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset ||
                OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                if (distanceDefinition.EndDistanceMethod == DistanceDefinitionMethod.EntireElement &&
                    distanceDefinition.StartDistanceMethod == DistanceDefinitionMethod.EntireElement)
                {
                    if (StartDistance != null) RemoveEntry((uint) EntryTag.StartDistance, StartDistance);
                    if (EndDistance != null) RemoveEntry((uint) EntryTag.EndDistance, EndDistance);

                    if (EndLength != null) { RemoveEntry((uint)EntryTag.EndLength, EndLength); }

                    StartDistanceMethod.Value = distanceDefinition.StartDistanceMethod;

                    EndDistanceMethod.Value = distanceDefinition.EndDistanceMethod;

                    return;
                }
            }

           
            // Otherwise the end is kept either as EndLength (GivenLength) or as EndDistance (any
            // other method), never both, so GetRatio and ConstructTarget can tell which one to
            // read. The chosen entry in the definition must be non-null, since ShallowCopy is
            // called on it.
            if (distanceDefinition.EndDistanceMethod == DistanceDefinitionMethod.GivenLength)
            {
                if (EndDistance != null)
                {
                    RemoveEntry((int)EntryTag.EndDistance, EndDistance);
                }

                if (EndLength == null)
                {
                    AddEntry((int)EntryTag.EndLength, distanceDefinition.EndLength.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((int)EntryTag.EndLength, EndLength, distanceDefinition.EndLength.ShallowCopy());
                }
            }
            else
            {
                if (EndLength != null)
                {
                    RemoveEntry((int)EntryTag.EndLength, EndLength);
                }

                if (EndDistance == null)
                {
                    AddEntry((int)EntryTag.EndDistance, distanceDefinition.EndDistance.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((int)EntryTag.EndDistance, EndDistance, distanceDefinition.EndDistance.ShallowCopy());
                }
            }

            // StartDistance is stored for every method on this path, including EntireElement, so
            // the definition must carry one.
            if (StartDistance == null)
            {
                AddEntry((int)EntryTag.StartDistance, distanceDefinition.StartDistance.ShallowCopy());
            }
            else
            {
                ReplaceEntry((int)EntryTag.StartDistance, StartDistance, distanceDefinition.StartDistance.ShallowCopy());
            }

            // The methods are written last. ConstructTarget uses them to decide whether the stored
            // distances are read at all.
            StartDistanceMethod.Value = distanceDefinition.StartDistanceMethod;

            EndDistanceMethod.Value = distanceDefinition.EndDistanceMethod;
        }

        /// <summary>
        ///     Set the offset definition
        /// </summary>
        /// <param name="offsetDefinition">The offset definition</param>
        public void SetOffsetDefinition(ProfileOffsetDefinition offsetDefinition)
        {
            // UnsignedSingleOffset stores the magnitude entry and the side option and clears
            // StartOffset and EndOffset. It copies Ratio only when one is supplied, then returns
            // before the shared method assignment at the end.
            if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                if (UnsignedOffset == null) { AddEntry((int)EntryTag.UnsignedOffset, offsetDefinition.UnsignedSingleOffset.ShallowCopy()); }
                else { ReplaceEntry((int)EntryTag.UnsignedOffset, UnsignedOffset, offsetDefinition.UnsignedSingleOffset.ShallowCopy()); }
                // The definition's side option object replaces the rule's. ConstructTarget reads
                // its Value, so a definition without a side fails there.
                UnsignedOffsetSide = offsetDefinition.UnsignedSingleOffsetSide;
                if (StartOffset != null) RemoveEntry((uint)EntryTag.StartOffset, StartOffset);
                if (EndOffset != null) { RemoveEntry((uint)EntryTag.EndOffset, EndOffset); }
                if (offsetDefinition.Ratio != null)
                {
                    if (Ratio == null) { AddEntry((uint)EntryTag.Ratio, offsetDefinition.Ratio.ShallowCopy()); }
                    else { ReplaceEntry((uint)EntryTag.Ratio, Ratio, offsetDefinition.Ratio.ShallowCopy()); }
                }
                OffsetMethod.Value = offsetDefinition.OffsetMethod;
                return;
            }

            // SingleOffset keeps one offset entry and drops any start and end offsets; a supplied
            // Ratio is still copied.
            if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.SingleOffset)
            {
                if (SingleOffset == null) { AddEntry((uint)EntryTag.SingleOffset, offsetDefinition.SingleOffset.ShallowCopy()); }
                else { ReplaceEntry((uint)EntryTag.SingleOffset, SingleOffset, offsetDefinition.SingleOffset.ShallowCopy()); }
                if (StartOffset != null) RemoveEntry((uint)EntryTag.StartOffset, StartOffset);
                if (EndOffset != null) { RemoveEntry((uint)EntryTag.EndOffset, EndOffset); }
                if (offsetDefinition.Ratio != null)
                {
                    if (Ratio == null) { AddEntry((uint)EntryTag.Ratio, offsetDefinition.Ratio.ShallowCopy()); }
                    else { ReplaceEntry((uint)EntryTag.Ratio, Ratio, offsetDefinition.Ratio.ShallowCopy()); }
                }
            }
            else if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.VariableOffset)
            {
                // VariableOffset needs both StartOffset and EndOffset in the definition and
                // removes SingleOffset. An earlier Ratio entry stays when the definition has none.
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
                    if (Ratio == null) { AddEntry((uint)EntryTag.Ratio, offsetDefinition.Ratio.ShallowCopy()); }
                    else { ReplaceEntry((uint)EntryTag.Ratio, Ratio, offsetDefinition.Ratio.ShallowCopy()); }
                }
                if (SingleOffset != null) RemoveEntry((uint)EntryTag.SingleOffset, SingleOffset);
            }

            // OffsetAndRatio is tested apart from the chain above. It needs StartOffset and Ratio,
            // and it removes EndOffset because ConstructTarget derives the end offset from the
            // ratio.
            if (offsetDefinition.OffsetMethod == OffsetDefinitionMethod.OffsetAndRatio)
            {
                if (StartOffset == null)
                {
                    AddEntry((uint)EntryTag.StartOffset, offsetDefinition.StartOffset.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((int)EntryTag.StartOffset, StartOffset,offsetDefinition.StartOffset.ShallowCopy());                   
                }
                if (Ratio == null)
                {
                    AddEntry((uint)EntryTag.Ratio, offsetDefinition.Ratio.ShallowCopy());
                }
                else
                {
                    ReplaceEntry((uint)EntryTag.Ratio, Ratio, offsetDefinition.Ratio.ShallowCopy());
                }
                if (EndOffset != null) RemoveEntry((uint)EntryTag.EndOffset, EndOffset);
            }

            // Reached by every method except UnsignedSingleOffset, which has already set it.
            OffsetMethod.Value = offsetDefinition.OffsetMethod;
        }

        /// <summary>
        ///     To get the ratio, the method is to check the start distance end distance.  The ratio is set to 0 if the start
        ///     and end offsets are equal.
        /// </summary>
        /// <param name="endOffset">The end offset</param>
        /// <returns>The ratio</returns>
        public double GetRatio(double endOffset)
        {
            // The ratio is horizontal run per unit of offset change. With StartDistance 10,
            // EndDistance 110, StartOffset 2 and endOffset 4 the result is 100 / 2 = 50; with
            // EndLength 60 instead it is 60 / 2 = 30. StartOffset must exist, and so must
            // StartDistance when EndDistance is used.
            var dltOffset = endOffset - StartOffset.Value;
            if (dltOffset == 0) return 0; // might use Double.Epsilon or TestHelpers.SmallToleranceValue.
            if (EndDistance != null)
                return (EndDistance.Value - StartDistance.Value) / dltOffset;
            if (EndLength != null)
                return EndLength.Value / dltOffset;
            // Gives 0 when neither end entry is stored, as in the whole-element single-offset
            // case.
            return 0;
        }

        #endregion

        #region Protected methods



        /// <summary>
        /// Returns null when there is no reference, when the start and end positions nearly
        /// coincide, when the start lies at or past the reference length, or when clipping leaves
        /// no element; otherwise returns the offset profile.
        /// </summary>
        protected override ProfileElement ConstructTarget(bool closedPlanGeometry, double profileSpaceRange)
        {            
            var basePrifileEntity = LinearElementReference;
            if (basePrifileEntity == null)
            {
                return null;
            }
            // base profile element
            var referenceProfileElement = basePrifileEntity.BaseProfileIntervalExtendedGeometry;
            ProfileElement representionOfNewProfile = null;
            


            // dirtyOffset is the first offset passed to GetOffsetProfile, factor is the sign
            // applied to an unsigned offset, and shiftY is the second offset for the two-value
            // call.
            double dirtyOffset = 0, factor = 1;
            var shiftY = 0d;
            // Use the projected length in case some segments are vertical.
            var dLength = referenceProfileElement.ProjectedLength;

            // Positions along the reference are measured against its ProjectedLength, dLength.
            // directionModifier is -1 for ReverseSolution.True and affects only the non-reversed
            // GivenLength end.
            double directionModifier = 1;
            if(SolutionSelection.Value == ReverseSolution.True)
            {
                directionModifier = -1;
            }
            // For a ProfileComplex, this numbers every leaf 1, 2, 3 and so on, and replaces
            // referenceProfileElement with the rebuilt complex before it is offset.
            SetGeometryUserData(ref referenceProfileElement); //Set the UserData property for every ProfileElement in ProfileComplex.
            // An unsigned offset keeps its magnitude and takes its sign from the side:
            // UnsignedOffset -3 with side Left gives 3 and factor -1, hence -3; with side Right it
            // gives +3.
            if (OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                dirtyOffset = OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset
                    ? Math.Abs(UnsignedOffset.Value)
                    : SingleOffset.Value;
                factor = OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset
                    ? UnsignedOffsetSide.Value == OffsetSide.Left? -1 : 1
                    : 1;
            }
            else if(OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
            {
                // A single offset is used with the sign it was given.
                dirtyOffset = SingleOffset.Value;
            }
            var offset = 0d;
            var endOffset = 0d;

            // single offset without any limitation.
            if (OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset ||
                OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
            {
                // A whole-element single offset skips clipping: the entire reference is offset by
                // the signed value. When the rule is reversed, the result is reversed too if it
                // implements IReversible.
                if (StartDistanceMethod.Value == DistanceDefinitionMethod.EntireElement &&
                    EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
                {
                    var seggedSymbologyOffset = dirtyOffset * factor;
                    representionOfNewProfile = referenceProfileElement.GetOffsetProfile(seggedSymbologyOffset);
                    if (ReverseStatus && representionOfNewProfile != null &&
                        representionOfNewProfile is IReversible)
                    {
                        ((IReversible) representionOfNewProfile).Reverse();
                    }
                    return representionOfNewProfile;
                }
            }
            // The start position is 0 for EntireElement, or dLength when reversed; for other
            // methods it is the stored StartDistance.
            if (StartDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
            {
                offset = ReverseStatus ? dLength : 0;
            }
            else
            {
                offset = StartDistance.Value ;
            }
            // The end position is dLength for EntireElement, or 0 when reversed. For GivenLength
            // with offset 20 and EndLength 50 it is 70, or -30 under ReverseSolution.True; when
            // reversed with dLength 200 it is 150. Other methods use EndDistance.
            if (EndDistanceMethod.Value == DistanceDefinitionMethod.EntireElement)
            {
                endOffset = ReverseStatus ? 0 : dLength;
            }
            else if (EndDistanceMethod.Value == DistanceDefinitionMethod.GivenLength)
            {
                endOffset = ReverseStatus ? dLength - EndLength.Value : offset + (EndLength.Value * directionModifier);
            }
            else
            {
                endOffset = EndDistance.Value;
            }

            // A stretch of near-zero length builds nothing, and null is returned.
            if (!ComparisonHelpers.DistancesNearEqual(offset, endOffset))
            {
                // Picks the start offset (dirtyOffset) and the end offset (shiftY) for the chosen
                // method.
                if (OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
                {
                    dirtyOffset = SingleOffset.Value;
                    shiftY = SingleOffset.Value;
                }
                else if (OffsetMethod.Value == OffsetDefinitionMethod.OffsetAndRatio)
                {
                    var ratio = Ratio.Value.DecimalRatio;
                    dirtyOffset = StartOffset.Value;
                    shiftY = dirtyOffset;
                    
                    // The end offset follows from the run divided by the ratio: shiftY =
                    // StartOffset + (endOffset - offset) / ratio. Start 2, run 100 and ratio 50
                    // give 4, the inverse of GetRatio. A zero ratio keeps the offset constant and
                    // avoids dividing by zero.
                    if (Math.Abs(ratio) > 0)
                    {
                        shiftY = (endOffset - offset + (ratio * StartOffset.Value))/ratio;
                    }
                }
                else if (OffsetMethod.Value == OffsetDefinitionMethod.UnsignedSingleOffset)
                {
                    dirtyOffset = dirtyOffset * factor;
                    shiftY = dirtyOffset;
                }
                else
                {
                    // VariableOffset uses its stored start and end offsets directly.
                    dirtyOffset = StartOffset.Value;
                    shiftY = EndOffset.Value;
                }

                // Clamps the stretch to the reference. With dLength 200, positions 250..300 become
                // 0..200 and 150..300 become 150..200. A start beyond dLength or before the
                // reference start's DistanceAlong is reset to 0.
                if (offset >= dLength && endOffset > dLength)
                {
                    offset = 0;
                    endOffset = dLength;
                }

                if (endOffset > dLength)
                {
                    endOffset = dLength;
                }
                if (offset > dLength || offset < referenceProfileElement.StartPoint.DistanceAlong)
                {
                    offset = 0;
                }

                // A start still at or past dLength, for example 200 with dLength 200, leaves
                // nothing to offset.
                if (offset >= dLength)
                {
                    return null;
                }
                // Both positions are relative to the reference start's X. Each becomes a point on
                // the reference through GetYAtX, and the two points trim or extend its ends by
                // vertical projection before offsetting.
                if (offset >= 0 && endOffset <= dLength) //General case
                {
                    // locate X distance from start of entire alignment, trim or extend base profile to distance.
                    var positionX = referenceProfileElement.StartPoint.Coordinates.X + offset;
                    var positionY = referenceProfileElement.GetYAtX(positionX);
                    var finalStartPoint = new DPoint3d(positionX, positionY);

                    // locate X distance from start of entire alignment, trim or extend base profile to distance.
                    positionX = referenceProfileElement.StartPoint.Coordinates.X + endOffset;
                    positionY = referenceProfileElement.GetYAtX(positionX);
                    var finalEndPoint = new DPoint3d(positionX, positionY);

                    // Clip the offset profile between offset and endOffset
                    referenceProfileElement = referenceProfileElement.ExtendOrTrimBeginByPointByVerticalProjection(finalStartPoint);
                    referenceProfileElement = referenceProfileElement.ExtendOrTrimEndByPointByVerticalProjection(finalEndPoint);
                    if (referenceProfileElement != null)
                    {
                        // SingleOffset uses the one-value overload. All other methods pass start
                        // and end offsets, which are equal for UnsignedSingleOffset.
                        if (OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
                        {
                            representionOfNewProfile = referenceProfileElement.GetOffsetProfile(dirtyOffset);
                        }
                        else
                        {
                            representionOfNewProfile = referenceProfileElement.GetOffsetProfile(dirtyOffset, shiftY);
                        }
                    }
                }
                else
                {
                    // After the clamps above, this branch is reached with a negative start. The
                    // reference is extended, its start is projected onto the extension, and that
                    // DistanceAlong is added to both positions before the same trim-and-offset
                    // steps. Without both StartDistance and EndDistance entries nothing is built
                    // and null is returned.
                    var extendedProfile = Helpers.ExtendElement(referenceProfileElement) as ProfileElement;

                    if (StartDistance != null && EndDistance != null)
                    {
                        // if negative, the profile will have been extend backward by that distance.
                        var start =
                            extendedProfile.ProjectPointOnPerpendicular(referenceProfileElement.StartPoint.Coordinates).DistanceAlong;
                        offset += start;
                        endOffset += start;

                        var positionX = referenceProfileElement.StartPoint.Coordinates.X + offset;
                        var positionY = referenceProfileElement.GetYAtX(positionX);
                        var finalStartPoint = new DPoint3d(positionX, positionY);
                        positionX = referenceProfileElement.StartPoint.Coordinates.X + endOffset;
                        positionY = referenceProfileElement.GetYAtX(positionX);
                        var finalEndPoint = new DPoint3d(positionX, positionY);
                        referenceProfileElement = referenceProfileElement.ExtendOrTrimBeginByPointByVerticalProjection(finalStartPoint);
                        referenceProfileElement = referenceProfileElement.ExtendOrTrimEndByPointByVerticalProjection(finalEndPoint);

                        if (referenceProfileElement != null)
                        {
                            if (OffsetMethod.Value == OffsetDefinitionMethod.SingleOffset)
                            {
                                representionOfNewProfile = referenceProfileElement.GetOffsetProfile(dirtyOffset);
                            }
                            else
                            {
                                representionOfNewProfile = referenceProfileElement.GetOffsetProfile(dirtyOffset, shiftY);
                            }
                        }
                    }
                }
            }

            return representionOfNewProfile;
        }

        private Bentley.RalmeNo.LinearGeometry.LinearElement ConstructTargetFromRefSub()
        {
            return null;
        }

        private Bentley.Logging.ILogger m_logger;

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
        }
        /// <summary>
        /// Only a ProfileComplex is changed: elem is replaced through ref with a renumbered
        /// rebuild, and numbering starts at 1.
        /// </summary>
        private void SetGeometryUserData(ref Bentley.RalmeNo.LinearGeometry.ProfileElement elem)
        {
            Bentley.RalmeNo.LinearGeometry.ProfileComplex pCom = elem as Bentley.RalmeNo.LinearGeometry.ProfileComplex;
            //Set UserData and return ProfileComplex 
            if (pCom != null)
            {
                int findex = 1;//Index start from 1
                elem = SetComplexGeometryUserData(pCom, ref findex);
            }
        }
 
        /// <summary>
        /// Walks the complex depth first, sharing pos by ref so numbering continues through nested
        /// complexes: [a, [b, c], d] gives a=1, b=2, c=3, d=4. Leaves get their UserData set in
        /// place, and each complex level is rebuilt as a new ProfileComplex from the collected
        /// children.
        /// </summary>
        private Bentley.RalmeNo.LinearGeometry.ProfileElement SetComplexGeometryUserData(Bentley.RalmeNo.LinearGeometry.ProfileComplex elem, ref int pos)
        {
            //Set UserData for each ProfileElement in ProfileComplex elem from start, such as 1, 2, 3, 4, ...
            //If the elementary ProfileElement is ProfileComplex, then get into recursion 
            List<Bentley.RalmeNo.LinearGeometry.ProfileElement> tempCut = new List<Bentley.RalmeNo.LinearGeometry.ProfileElement>();
            foreach (Bentley.RalmeNo.LinearGeometry.ProfileElement de in elem)
            {
                Bentley.RalmeNo.LinearGeometry.ProfileComplex pCom = de as Bentley.RalmeNo.LinearGeometry.ProfileComplex;
                if (pCom != null)
                {
                    tempCut.Add(SetComplexGeometryUserData(pCom, ref pos));
                }
                else
                {
                    de.UserData = (long)pos++;
                    tempCut.Add(de);
                }
            }

            return new Bentley.RalmeNo.LinearGeometry.ProfileComplex(tempCut.ToArray());
        }
        #endregion
    }
}
