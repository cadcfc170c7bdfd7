using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{

    /// <summary>
    /// SuperElevationControlLineNamedEntity Class
    /// </summary>
    public class SuperElevationControlLineNamedEntity : SuperElevationNamedEntity
    {
        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        protected SuperElevationControlLineNamedEntity()
            : base()
        { }

        /// <summary>
        /// Constructor
        /// </summary>
        internal SuperElevationControlLineNamedEntity(Bentley.RalmeNo.Model.CivilModel civilModel,
            SuperElevationNamedEntity adjacentSuperElevation,
            Bentley.RalmeNo.Objects.OptionEntry<SuperElevationType> superType,
            Bentley.RalmeNo.Objects.OptionEntry<Side> side,
            DistanceEntry insideEdge,
            DistanceEntry width,
            SlopeEntry normalCrossSlope,
            Bentley.RalmeNo.Objects.BoolEntry copyValues,
            Bentley.RalmeNo.Objects.BoolEntry mirrorAll,
            Bentley.RalmeNo.Objects.BoolEntry excludeNormalCrown,
            SlopeEntry normalCrown,
            SlopeEntry maxCrossSlope,
            LinearEntity2dInPlan reference)
            : base()
        {
            // The entity owns its rule through the holder. The rule reads the adjacent section and
            // its slope entries by reference tag.
            this.m_superElevationNamedEntityRuleHolder.ObjectReference =
               new Bentley.RalmeNo.GeometryModel.SuperElevation.SuperElevationControlLineNamedEntityRule(civilModel,
                   adjacentSuperElevation, superType, side, insideEdge, width, normalCrossSlope, copyValues, mirrorAll, excludeNormalCrown, normalCrown, maxCrossSlope, reference);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Create SuperElevationNamedEntity. 
        /// </summary>
        internal static SuperElevationControlLineNamedEntity CreateControlLine()
        {
            return new SuperElevationControlLineNamedEntity();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Get the named control line rule of this named entity.
        /// </summary>
        public SuperElevationControlLineNamedEntityRule ControlLineRule
        {
            get
            {
                return this.m_superElevationNamedEntityRuleHolder.ObjectReference as
                    SuperElevationControlLineNamedEntityRule;
            }
        }

        #endregion

        public bool AddTransitions()
        {
            SuperElevationControlLineNamedEntityRule rule = this.ControlLineRule;
            if (rule != null)
                return (rule.AddTransitions());
            else
                return false;
        }

    }

    /// <summary>
    /// SuperElevationControlLineNamedEntityRule Class
    /// </summary>
    public class SuperElevationControlLineNamedEntityRule : SuperElevationNamedEntityRule
    {
        #region Reference Tag Enumeration

        /// <summary>
        /// This enumeration represents all the reference tags a SuperElevationControlLine.
        /// </summary>
        private enum ReferenceTag : int
        {
            /// <summary>
            /// These tag values identify the stored entries. Changing them breaks entries that were
            /// already saved. The same numbers are reused by the shoulder rule in its own
            /// enumeration.
            /// </summary>
            RefereneNormalCrownEntry = 11,
            ReferenceMaxCrossSlopeEntry = 12,
            ReferenceAdjacentSuperElevation = 13
        };
        #endregion

        #region Member Variables
        private Bentley.RalmeNo.Objects.BoolEntry m_copyValues = new Bentley.RalmeNo.Objects.BoolEntry(false);
        private Bentley.RalmeNo.Objects.BoolEntry m_mirrorAll = new Bentley.RalmeNo.Objects.BoolEntry(false);
        private Bentley.RalmeNo.Objects.BoolEntry m_excludeNormalCrown = new Bentley.RalmeNo.Objects.BoolEntry(false);
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        protected SuperElevationControlLineNamedEntityRule()
            : base()
        { }

        /// <summary>
        /// Constructor
        /// </summary>
        internal SuperElevationControlLineNamedEntityRule(Bentley.RalmeNo.Model.CivilModel civilModel,
            SuperElevationNamedEntity adjacentSuperElevation,
            Bentley.RalmeNo.Objects.OptionEntry<SuperElevationType> superType,
            Bentley.RalmeNo.Objects.OptionEntry<Side> side,
            DistanceEntry insideEdge,
            DistanceEntry width,
            SlopeEntry normalCrossSlope,
            Bentley.RalmeNo.Objects.BoolEntry copyValues,
            Bentley.RalmeNo.Objects.BoolEntry mirrorAll,
            Bentley.RalmeNo.Objects.BoolEntry excludeNormalCrown,
            SlopeEntry normalCrown,
            SlopeEntry maxCrossSlope,
            LinearEntity2dInPlan reference)
            : base(civilModel, superType, side, insideEdge,
            width, null, null, normalCrossSlope, reference)
        {
            this.m_copyValues = copyValues;
            this.m_mirrorAll = mirrorAll;
            this.m_excludeNormalCrown = excludeNormalCrown;
            // The adjacent section is a mandatory reference, so this rule depends on it and is
            // re-evaluated when it changes. A null one leaves AddTransitions returning false.
            if (adjacentSuperElevation != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceAdjacentSuperElevation, adjacentSuperElevation);
            if (normalCrown != null)
                this.AddEntry((uint)ReferenceTag.RefereneNormalCrownEntry, normalCrown);

            if (maxCrossSlope != null)
                this.AddEntry((uint)ReferenceTag.ReferenceMaxCrossSlopeEntry, maxCrossSlope);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Create SuperElevationControlLineNamedEntity. 
        /// </summary>
        internal static SuperElevationControlLineNamedEntityRule CreateControlLine()
        {
            return new SuperElevationControlLineNamedEntityRule();
        }
        #endregion


        #region Properties

        public SlopeEntry RefereneNormalCrownEntry
        {
            get { return (SlopeEntry)this.GetEntry((uint)ReferenceTag.RefereneNormalCrownEntry); }
        }

        public SlopeEntry ReferenceMaxCrossSlopeEntry
        {
            get { return (SlopeEntry)this.GetEntry((uint)ReferenceTag.ReferenceMaxCrossSlopeEntry); }
        }

        public SuperElevationNamedEntity ReferenceAdjacentSuperElevation
        {
            get { return GetReferenceEntity<SuperElevationNamedEntity>((uint)ReferenceTag.ReferenceAdjacentSuperElevation); }
        }

        /// <summary>
        /// Get the target control line.
        /// </summary>
        public SuperElevationControlLineNamedEntity TargetSuperElevationControlLine
        {
            get { return this.m_targetSuperElevationHolder.ObjectReference as SuperElevationControlLineNamedEntity; }
        }

        public bool CopyValues
        {
            get { return this.m_copyValues.Value; }
            set { this.m_copyValues.Value = value; }
        }

        public bool MirrorAll
        {
            get { return this.m_mirrorAll.Value; }
            set { this.m_mirrorAll.Value = value; }
        }

        public bool ExcludeNormalCrown
        {
            get { return this.m_excludeNormalCrown.Value; }
            set { this.m_excludeNormalCrown.Value = value; }
        }

        #endregion
        #region Overrides

        /// <summary>
        /// This method is overridden to process the name entity rule.
        /// </summary>
        /// <param name="objectSpace"> the IObjectTracker where all M Objects live </param>
        /// <param name="changeEvents"> the change events to which the rule must respond </param>
        /// <param name="info"> DependencyCycleInfo </param>
        protected override Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport Evaluate(
            Bentley.RalmeNo.Objects.IObjectTracker objectSpace,
            IEnumerable<Bentley.RalmeNo.Objects.ObjectChangeInfo> changeEvents,
            Bentley.RalmeNo.Objects.DependencyCycleInfo info)
        {
            try
            {
                if (objectSpace != null && changeEvents != null)
                {
                    // The target is written back only when transitions were rebuilt. The base
                    // evaluation still runs in both cases.
                    if (AddTransitions() == true)
                        objectSpace.PersistChanges(this);

                    return base.Evaluate(objectSpace, changeEvents, info);
                }
                else
                {
                    // Return the default no change required report.
                    Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport report =
                        new Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport(
                        RuleProcessingStatus.Accepted);
                    return report;
                }
            }
            catch (Exception exc)
            {
                Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport report =
                new Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport(RuleProcessingStatus.Accepted,
                    LogSeverity.Error, exc.Source, exc.Message);
                return report;
            }

        }
        #endregion
        public bool AddTransitions()
        {
            SuperElevationControlLineNamedEntity targetSuperElevation = this.TargetSuperElevationControlLine;
            SuperElevationNamedEntity adjacentElevation = this.ReferenceAdjacentSuperElevation;
            SlopeEntry refereneNormalCrownEntry = this.RefereneNormalCrownEntry;
            SlopeEntry referenceMaxCrossSlopeEntry = this.ReferenceMaxCrossSlopeEntry;
            // The normal crown entry and the adjacent section are the only preconditions here. A
            // null target or a null max slope is checked separately below, and either one makes
            // the method return false without changes.
            if (adjacentElevation == null || refereneNormalCrownEntry == null)
                return false;
            DistanceAlongEntry startDistance = DistanceAlongEntry.CreateForUI(adjacentElevation.AdjustedStartDistance);
            DistanceAlongEntry endDistance = DistanceAlongEntry.CreateForUI(adjacentElevation.AdjustedEndDistance);
            startDistance.Format = 4;
            endDistance.Format = 4;
            PivotEdgeType pivotEdgeType = PivotEdgeType.LeftEdge;
            // With mirroring on, the pivot follows the adjacent section's side. Without it, the
            // pivot follows this control line's side.
            if (!MirrorAll)
            {
                if (this.SideOfCenterlineEntry.Value == Side.Right)
                {
                    pivotEdgeType = PivotEdgeType.RightEdge;
                }
            }
            else
            {
                if (adjacentElevation.SideOfCenterline == Side.Right)
                {
                    pivotEdgeType = PivotEdgeType.RightEdge;
                }
            }
            double crossSlope = refereneNormalCrownEntry.Value;
            // A mirrored control line flips the sign of the normal crown for its start and end
            // points, unless normal crowns are excluded. For example, -0.02 becomes 0.02.
            if (MirrorAll && !ExcludeNormalCrown)
            {
                crossSlope *= -1;
            }

            if (targetSuperElevation != null && adjacentElevation != null && refereneNormalCrownEntry != null && referenceMaxCrossSlopeEntry != null)
            {
                targetSuperElevation.RemoveSuperTransitions();
                SuperElevationTransitionEntity transition;
                // When values are copied, no start or end normal-crown point is added, and every
                // transition of the adjacent section is taken as is. When values are not copied,
                // only the transitions in the range are used, and their slopes are replaced by
                // this line's own values.
                if (!CopyValues)
                    transition = targetSuperElevation.AddSuperTransition(startDistance, SlopeEntry.CreateForUI(crossSlope), 
                        new OptionEntry<PivotEdgeType>(pivotEdgeType),
                    new OptionEntry<SuperElevationTransitionType>(SuperElevationTransitionType.Linear),
                    new OptionEntry<RDSuperPointType>(RDSuperPointType.NormalCrown), 0.0, false);

                adjacentElevation.ParentSuperElevationSection.BeginCompute(true);
                List<SuperElevationTransitionEntity> adjacentTransitions;
                if (CopyValues)
                    adjacentTransitions = adjacentElevation.GetAllTransitions(adjacentElevation.AdjustedStartDistance, adjacentElevation.AdjustedEndDistance);
                else
                    adjacentTransitions = adjacentElevation.GetTransitions(adjacentElevation.AdjustedStartDistance, adjacentElevation.AdjustedEndDistance);
                foreach (SuperElevationTransitionEntity t in adjacentTransitions)
                {
                    SlopeEntry slopeEntry = SlopeEntry.CreateForUI(t.CrossSlope);
                    bool excludeTrans = false;
                    if (!CopyValues)
                    {
                        if (t.RDPointType == RDSuperPointType.FullSuper)
                        {
                            // A positive full super takes the absolute value of the max slope, a
                            // negative one takes its negated absolute value, and a zero one takes
                            // the max slope exactly as stored.
                            slopeEntry.Value = (t.CrossSlope > 0.0) ? Math.Abs(referenceMaxCrossSlopeEntry.Value)
                                : (t.CrossSlope < 0.0) ? -Math.Abs(referenceMaxCrossSlopeEntry.Value) : referenceMaxCrossSlopeEntry.Value;
                        }
                        else if(t.RDPointType == RDSuperPointType.NormalCrown)
                        {
                            slopeEntry.Value = refereneNormalCrownEntry.Value;
                        }
                    }

                    // Excluded normal crowns are still added, but they are tied by a distance
                    // offset of zero instead of a mirrored slope.
                    if (ExcludeNormalCrown)
                    {
                        if(t.RDPointType == RDSuperPointType.NormalCrown)
                        {
                            excludeTrans = true;
                        }
                    }
                    transition = targetSuperElevation.AddSuperTransition(t.DistanceEntry.DeepCopy() as DistanceAlongEntry, slopeEntry, new OptionEntry<PivotEdgeType>(pivotEdgeType),
                    new OptionEntry<SuperElevationTransitionType>(t.Type),
                    new OptionEntry<RDSuperPointType>(t.RDPointType), t.NonLinearCurveLength, false);

                    if(transition != null)
                    {
                        // Each new point is tied to its source transition t. Mirrored points
                        // follow t's slope, and the others follow t's station with a zero offset,
                        // so edits to the adjacent section carry over when the model is
                        // recomputed.
                        if (MirrorAll && !excludeTrans)
                            transition.SetSlopeConstraint(new OptionEntry<SuperElevationSlopeConstraintType>(SuperElevationSlopeConstraintType.MirrorCrossSlope), 
                                null, t, null);
                        else
                            transition.SetDistanceConstraint(new OptionEntry<SuperElevationDistanceConstraintType>(SuperElevationDistanceConstraintType.DistanceOffset), 
                                t, null, DoubleEntry.CreateForUI(0.0));
                    }

                }

                if(!CopyValues)
                    targetSuperElevation.AddSuperTransition(endDistance, SlopeEntry.CreateForUI(crossSlope), new OptionEntry<PivotEdgeType>(pivotEdgeType),
                        new OptionEntry<SuperElevationTransitionType>(SuperElevationTransitionType.Linear),
                        new OptionEntry<RDSuperPointType>(RDSuperPointType.NormalCrown), 0.0, false);

                adjacentElevation.ParentSuperElevationSection.EndCompute();

                return true;
            }
            return false;
        }


    }

    /// <summary>
    /// SuperElevationShoulderNamedEntity Class
    /// </summary>
    public class SuperElevationShoulderNamedEntity : SuperElevationNamedEntity
    {
        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        protected SuperElevationShoulderNamedEntity()
            : base()
        { }

        /// <summary>
        /// Constructor
        /// </summary>
        internal SuperElevationShoulderNamedEntity(Bentley.RalmeNo.Model.CivilModel civilModel,
            SuperElevationNamedEntity adjacentSuperElevation,
            Bentley.RalmeNo.Objects.OptionEntry<SuperElevationType> superType,
            Bentley.RalmeNo.Objects.OptionEntry<Side> side,
            DistanceEntry insideEdgeOffset,
            DistanceEntry width,
            SlopeEntry initialCrossSlope,
            SlopeEntry highDifference,
            Bentley.RalmeNo.Objects.BoolEntry setMax,
            SlopeEntry maxSlope,
            Bentley.RalmeNo.Objects.OptionEntry<ShoulderRollupTransition> transitionMethod,
            DistanceAlongEntry length,
            SlopeEntry lowDifference,
            Bentley.RalmeNo.Objects.BoolEntry setMin,
            SlopeEntry minSlope,
            LinearEntity2dInPlan reference)
        {
            this.m_superElevationNamedEntityRuleHolder.ObjectReference =
               new SuperElevationShoulderNamedEntityRule(civilModel, adjacentSuperElevation, superType, side,
               insideEdgeOffset, width, initialCrossSlope, highDifference, setMax, maxSlope, transitionMethod,
               length, lowDifference, setMin, minSlope, reference);
        }
        #endregion

        #region Methods
        /// <summary>
        /// Create SuperElevationNamedEntity. 
        /// </summary>
        internal static SuperElevationShoulderNamedEntity CreateShoulder()
        {
            return new SuperElevationShoulderNamedEntity();
        }
        #endregion

        #region Properties
        /// <summary>
        /// Get the named superelevation rule of this named entity.
        /// </summary>
        public SuperElevationShoulderNamedEntityRule ShoulderRule
        {
            get
            {
                return this.m_superElevationNamedEntityRuleHolder.ObjectReference as
                    SuperElevationShoulderNamedEntityRule;
            }
        }
        #endregion

        public bool AddTransitions()
        {
            SuperElevationShoulderNamedEntityRule rule = this. ShoulderRule;
            if (rule != null)
                return (rule.AddTransitions());
            else
                return false;
        }
    }

    /// <summary>
    /// SuperElevationShoulderNamedEntityRule Class
    /// </summary>
    public class SuperElevationShoulderNamedEntityRule : SuperElevationNamedEntityRule
    {
        #region Reference Tag Enumeration

        /// <summary>
        /// This enumeration represents all the reference tags a SuperElevationShoulderNamedEntity.
        /// </summary>
        private enum ReferenceTag : int
        {
            /// <summary>
            /// These tag values identify the stored entries, so they must stay stable.
            /// </summary>
            ReferenceHighDifferenceEntry = 11,
            ReferenceMaxSlopeEntry = 12,
            ReferenceLengthEntry = 13,
            ReferenceLowDifferenceEntry = 14,
            ReferenceMinSlopeEntry = 15,
            ReferenceAdjacentSuperElevation = 16
        };
        #endregion

        #region Member Variables
        private Bentley.RalmeNo.Objects.OptionEntry<GeometryModel.SuperElevation.ShoulderRollupTransition> m_transitionMethod =
            new Bentley.RalmeNo.Objects.OptionEntry<ShoulderRollupTransition>(ShoulderRollupTransition.MatchTransitionSlope);
        private Bentley.RalmeNo.Objects.BoolEntry m_setMax = new Bentley.RalmeNo.Objects.BoolEntry(false);
        private Bentley.RalmeNo.Objects.BoolEntry m_setMin = new Bentley.RalmeNo.Objects.BoolEntry(false);
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        protected SuperElevationShoulderNamedEntityRule()
            : base()
        { }

        /// <summary>
        /// Constructor
        /// </summary>
        internal SuperElevationShoulderNamedEntityRule(Bentley.RalmeNo.Model.CivilModel civilModel,
            SuperElevationNamedEntity adjacentSuperElevation,
            Bentley.RalmeNo.Objects.OptionEntry<SuperElevationType> superType,
            Bentley.RalmeNo.Objects.OptionEntry<Side> side,
            DistanceEntry insideEdgeOffset,
            DistanceEntry width,
            SlopeEntry initialCrossSlope,
            SlopeEntry highDifference,
            Bentley.RalmeNo.Objects.BoolEntry setMax,
            SlopeEntry maxSlope,
            Bentley.RalmeNo.Objects.OptionEntry<ShoulderRollupTransition> transitionMethod,
            DistanceAlongEntry length,
            SlopeEntry lowDifference,
            Bentley.RalmeNo.Objects.BoolEntry setMin,
            SlopeEntry minSlope,
            LinearEntity2dInPlan reference)
            : base(civilModel, superType, side, insideEdgeOffset,
            width, null, null, initialCrossSlope, reference)
        {
            this.m_transitionMethod = transitionMethod;
            this.m_setMax = setMax;
            this.m_setMin = setMin;
            if (adjacentSuperElevation != null)
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceAdjacentSuperElevation, adjacentSuperElevation);

            if (highDifference != null)
                this.AddEntry((uint)ReferenceTag.ReferenceHighDifferenceEntry, highDifference);

            if (maxSlope != null)
                this.AddEntry((uint)ReferenceTag.ReferenceMaxSlopeEntry, maxSlope);

            if (length != null)
                this.AddEntry((uint)ReferenceTag.ReferenceLengthEntry, length);

            if (lowDifference != null)
                this.AddEntry((uint)ReferenceTag.ReferenceLowDifferenceEntry, lowDifference);

            if (minSlope != null)
                this.AddEntry((uint)ReferenceTag.ReferenceMinSlopeEntry, minSlope);

        }
        #endregion

        #region Methods
        /// <summary>
        /// Create SuperElevationShoulderNamedEntity. 
        /// </summary>
        internal static SuperElevationShoulderNamedEntityRule CreateShoulder()
        {
            return new SuperElevationShoulderNamedEntityRule();
        }
        #endregion

        #region Properties

        public SlopeEntry ReferenceHighDifferenceEntry
        {
            get { return (SlopeEntry)this.GetEntry((uint)ReferenceTag.ReferenceHighDifferenceEntry); }
        }

        public SlopeEntry ReferenceMaxSlopeEntry
        {
            get { return (SlopeEntry)this.GetEntry((uint)ReferenceTag.ReferenceMaxSlopeEntry); }
        }

        public DistanceAlongEntry ReferenceLengthEntry
        {
            get { return (DistanceAlongEntry)this.GetEntry((uint)ReferenceTag.ReferenceLengthEntry); }
        }

        public SlopeEntry ReferenceLowDifferenceEntry
        {
            get { return (SlopeEntry)this.GetEntry((uint)ReferenceTag.ReferenceLowDifferenceEntry); }
        }

        public SlopeEntry ReferenceMinSlopeEntry
        {
            get { return (SlopeEntry)this.GetEntry((uint)ReferenceTag.ReferenceMinSlopeEntry); }
        }

        public SuperElevationNamedEntity ReferenceAdjacentSuperElevation
        {
            get { return GetReferenceEntity<SuperElevationNamedEntity>((uint)ReferenceTag.ReferenceAdjacentSuperElevation); }
        }

        /// <summary>
        /// Get the target superelevation.
        /// </summary>
        public SuperElevationShoulderNamedEntity TargetSuperElevationShoulder
        {
            get { return this.m_targetSuperElevationHolder.ObjectReference as SuperElevationShoulderNamedEntity; }
        }

        /// <summary>
        /// How to compute the shoulder rollover adjacent to a NormalCrown.
        /// </summary>
        public Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.GeometryModel.SuperElevation.ShoulderRollupTransition> TransitionMethod
        {
            get { return this.m_transitionMethod; }
            set { this.m_transitionMethod = value; }
        }

        /// <summary>
        /// Set the max slope.
        /// </summary>
        public bool SetMaxSlope
        {
            get { return this.m_setMax.Value; }
            set { this.m_setMax.Value = value; }
        }

        /// <summary>
        /// Set the min slope.
        /// </summary>
        public bool SetMinSlope
        {
            get { return this.m_setMin.Value; }
            set { this.m_setMin.Value = value; }
        }

        #endregion
        #region Overrides

        /// <summary>
        /// This method is overridden to process the name entity rule.
        /// </summary>
        /// <param name="objectSpace"> the IObjectTracker where all M Objects live </param>
        /// <param name="changeEvents"> the change events to which the rule must respond </param>
        /// <param name="info"> DependencyCycleInfo </param>
        protected override Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport Evaluate(
            Bentley.RalmeNo.Objects.IObjectTracker objectSpace,
            IEnumerable<Bentley.RalmeNo.Objects.ObjectChangeInfo> changeEvents,
            Bentley.RalmeNo.Objects.DependencyCycleInfo info)
        {
            try
            {
                if (objectSpace != null && changeEvents != null)
                {
                    if (AddTransitions() == true)
                        objectSpace.PersistChanges(this);

                    return base.Evaluate(objectSpace, changeEvents, info);
                }
                else
                {
                    // Return the default no change required report.
                    Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport report =
                        new Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport(
                        RuleProcessingStatus.Accepted);
                    return report;
                }
            }
            catch (Exception exc)
            {
                Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport report =
                new Bentley.RalmeNo.Objects.RuleManagement.RuleEvaluationReport(RuleProcessingStatus.Accepted,
                    LogSeverity.Error, exc.Source, exc.Message);
                return report;
            }

        }
        #endregion

        public bool AddTransitions()
        {
            SuperElevationShoulderNamedEntity targetSuperElevation = this.TargetSuperElevationShoulder;
            SuperElevationNamedEntity adjacentElevation = this.ReferenceAdjacentSuperElevation;
            SlopeEntry refereneNormalCrossSlope = this.ReferenceNormalCrossSlope;
            SlopeEntry highSlopeDifferenceEntry = this.ReferenceHighDifferenceEntry;
            SlopeEntry lowSlopeDifferenceEntry = this.ReferenceLowDifferenceEntry;
            SlopeEntry referenceMaxSlopeEntry = this.ReferenceMaxSlopeEntry;
            SlopeEntry referenceMinSlopeEntry = this.ReferenceMinSlopeEntry;
            DistanceAlongEntry length = this.ReferenceLengthEntry;
            // Any missing entry makes the method return false without touching the existing
            // transitions of the target.
            if (targetSuperElevation != null && adjacentElevation != null && refereneNormalCrossSlope != null 
                && highSlopeDifferenceEntry != null && lowSlopeDifferenceEntry != null 
                && referenceMaxSlopeEntry != null && referenceMinSlopeEntry != null && length != null)
            {
                // The old transitions are cleared first, so each evaluation rebuilds the full set
                // instead of appending to it.
                targetSuperElevation.RemoveSuperTransitions();
                DistanceAlongEntry startDistance = DistanceAlongEntry.CreateForUI(adjacentElevation.AdjustedStartDistance);
                DistanceAlongEntry endDistance = DistanceAlongEntry.CreateForUI(adjacentElevation.AdjustedEndDistance);
                startDistance.Format = 4;
                endDistance.Format = 4;
                
                double crossSlope = refereneNormalCrossSlope.Value;

                PivotEdgeType pivotEdgeType = PivotEdgeType.LeftEdge;
                // The pivot follows the adjacent section's side, not this shoulder's own side.
                if (adjacentElevation.SideOfCenterline == Side.Right)
                {
                    pivotEdgeType = PivotEdgeType.RightEdge;
                }
                targetSuperElevation.AddSuperTransition(startDistance, SlopeEntry.CreateForUI(crossSlope), new OptionEntry<PivotEdgeType>(pivotEdgeType),
                    new OptionEntry<SuperElevationTransitionType>(SuperElevationTransitionType.Linear),
                    new OptionEntry<RDSuperPointType>(RDSuperPointType.NormalCrown), 0.0, false);

                // BeginCompute and EndCompute bracket the reads of the adjacent section. An
                // exception in between skips EndCompute, and the Evaluate catch turns that
                // exception into an error report.
                adjacentElevation.ParentSuperElevationSection.BeginCompute(true);
                List<SuperElevationTransitionEntity> alignmentTransitions = adjacentElevation.GetTransitions(adjacentElevation.AdjustedStartDistance, adjacentElevation.AdjustedEndDistance);
                List<SuperElevationTransitionEntity> fullSuperTransitions = new List<SuperElevationTransitionEntity>();
                bool isFirstShoulder = true;
                foreach (SuperElevationTransitionEntity t in alignmentTransitions)
                {
                    // Only normal-crown and full-super points take part. The shoulder's slopes are
                    // recomputed for each pair of neighbours in this filtered list whose types
                    // differ. Pairs of the same type add no transitions.
                    if(t.RDPointType == RDSuperPointType.NormalCrown || t.RDPointType == RDSuperPointType.FullSuper)
                    {
                        fullSuperTransitions.Add(t);
                    }
                }

                // This runs Count - 1 times, so a list with zero or one point adds nothing between
                // the start and end normal-crown transitions.
                for (int i = 0; i < fullSuperTransitions.Count - 1; i++)
                {
                    SuperElevationTransitionEntity t1 = fullSuperTransitions[i];
                    SuperElevationTransitionEntity t2 = fullSuperTransitions[i + 1];
                    if (t1.RDPointType != t2.RDPointType)
                    {
                        double adjustedCrossSlope1 = 0.0;
                        double adjustedCrossSlope2 = 0.0;
                        double finalDistance1 = 0.0;
                        // The shoulder side is judged by comparing this shoulder's pivot with the
                        // adjacent transition's pivot. A matching pivot counts as the left
                        // shoulder.
                        bool isLeftShoulder = pivotEdgeType == t1.PivotType;
                        // The four branches depend on which end is the full-super point and
                        // whether its slope rises toward this shoulder's side (high side) or falls
                        // away (low side). A high side subtracts the high difference, and the
                        // result is never allowed to go below the normal slope. A low side
                        // subtracts the low difference, and the result is never allowed to go
                        // above the normal slope. For example, with a normal slope of -0.04, a
                        // full super of 0.06 and a high difference of 0.08, the result is -0.02.
                        // With a high difference of 0.12, the result of -0.06 is lifted to -0.04.
                        if (t2.RDPointType == RDSuperPointType.FullSuper
                            && ((isLeftShoulder && t2.CrossSlope > 0.0) || (!isLeftShoulder && t2.CrossSlope < 0.0)))
                        {
                            adjustedCrossSlope1 = crossSlope;
                            adjustedCrossSlope2 = t2.CrossSlope - highSlopeDifferenceEntry.Value;
                            if(adjustedCrossSlope2 < adjustedCrossSlope1)
                            {
                                adjustedCrossSlope2 = adjustedCrossSlope1;
                            }
                        }
                        else if (t1.RDPointType == RDSuperPointType.FullSuper
                            && ((isLeftShoulder && t1.CrossSlope > 0.0) || (!isLeftShoulder && t1.CrossSlope < 0.0)))
                        {
                            adjustedCrossSlope1 = t1.CrossSlope - highSlopeDifferenceEntry.Value;
                            adjustedCrossSlope2 = crossSlope;
                            if (adjustedCrossSlope1 < adjustedCrossSlope2)
                            {
                                adjustedCrossSlope1 = adjustedCrossSlope2;
                            }
                        }
                        else if (t2.RDPointType == RDSuperPointType.FullSuper
                            && ((isLeftShoulder && t2.CrossSlope < 0.0) || (!isLeftShoulder && t2.CrossSlope > 0.0)))
                        {
                            adjustedCrossSlope1 = crossSlope;
                            adjustedCrossSlope2 = t2.CrossSlope - lowSlopeDifferenceEntry.Value;
                            if (adjustedCrossSlope2 > adjustedCrossSlope1)
                            {
                                adjustedCrossSlope2 = adjustedCrossSlope1;
                            }
                        }
                        else
                        {
                            adjustedCrossSlope1 = t1.CrossSlope - lowSlopeDifferenceEntry.Value;
                            adjustedCrossSlope2 = crossSlope;
                            if (adjustedCrossSlope1 > adjustedCrossSlope2)
                            {
                                adjustedCrossSlope1 = adjustedCrossSlope2;
                            }
                        }

                        // The max and min limits are applied after the difference step, so they
                        // can override the clamp against the normal slope. When both are on, the
                        // min limit wins, because it is applied last.
                        if (SetMaxSlope)
                        {
                            if (adjustedCrossSlope1 > referenceMaxSlopeEntry.Value)
                                adjustedCrossSlope1 = referenceMaxSlopeEntry.Value;

                            if (adjustedCrossSlope2 > referenceMaxSlopeEntry.Value)
                                adjustedCrossSlope2 = referenceMaxSlopeEntry.Value;
                        }

                        if (SetMinSlope)
                        {
                            if (adjustedCrossSlope1 < referenceMinSlopeEntry.Value)
                                adjustedCrossSlope1 = referenceMinSlopeEntry.Value;

                            if (adjustedCrossSlope2 < referenceMinSlopeEntry.Value)
                                adjustedCrossSlope2 = referenceMinSlopeEntry.Value;
                        }



                        DistanceAlongEntry distance1;
                        DistanceAlongEntry distance2;
                        SlopeEntry adjustedSlopeEntry1;
                        SlopeEntry adjustedSlopeEntry2;
                        // The fixed length applies only to the first normal-crown/full-super pair
                        // when the method is not MatchTransitionSlope. Every later pair is
                        // computed by matching the slope.
                        if (TransitionMethod.Value == ShoulderRollupTransition.MatchTransitionSlope 
                            || isFirstShoulder == false)
                        {
                            DPoint3d P1 = new DPoint3d(t1.Distance, t1.CrossSlope);
                            DPoint3d P2 = new DPoint3d(t2.Distance, t2.CrossSlope);
                            Line transistionLine = new Line(P1, P2);

                            DPoint3d PT1 = new DPoint3d(P1);
                            DPoint3d PT2 = new DPoint3d(P2);
                            if (t2.RDPointType == RDSuperPointType.FullSuper
                                && ((isLeftShoulder && t2.CrossSlope > 0.0) || (!isLeftShoulder && t2.CrossSlope < 0.0)))
                            {
                                // Lower the full-super point to the adjusted slope and drop the
                                // normal-crown point by the same amount, so the reference line
                                // stays parallel to the adjacent transition. For example, P1 =
                                // (100, -0.02) and P2 = (200, 0.06) with adjustedCrossSlope2 =
                                // 0.04 give PT1 = (100, -0.04) and PT2 = (200, 0.04).
                                PT1.Y -= P2.Y - adjustedCrossSlope2 ;
                                PT2.Y = adjustedCrossSlope2;
                            }
                            else if (t1.RDPointType == RDSuperPointType.FullSuper
                                && ((isLeftShoulder && t1.CrossSlope > 0.0) || (!isLeftShoulder && t1.CrossSlope < 0.0)))
                            {
                                PT1.Y = adjustedCrossSlope1;
                                PT2.Y -= P1.Y - adjustedCrossSlope1;
                            }
                            else if (t2.RDPointType == RDSuperPointType.FullSuper
                                && ((isLeftShoulder && t2.CrossSlope < 0.0) || (!isLeftShoulder && t2.CrossSlope > 0.0)))
                            {
                                PT1.Y -= P2.Y - adjustedCrossSlope2;
                                PT2.Y = adjustedCrossSlope2;
                            }
                            else if (t1.RDPointType == RDSuperPointType.FullSuper
                                && ((isLeftShoulder && t1.CrossSlope < 0.0) || (!isLeftShoulder && t1.CrossSlope > 0.0)))
                            {
                                PT1.Y = adjustedCrossSlope1;
                                PT2.Y -= P1.Y - adjustedCrossSlope1;
                            }

                            Line referenceLine = new Line(PT1, PT2);

                            // The reference line is stretched from both ends so that the
                            // horizontal line at the adjusted slope still meets it when that point
                            // lies outside the stretch between t1 and t2. Line X values are
                            // stations and Y values are cross slopes, so the distances here are
                            // stations used as lengths.
                            referenceLine = referenceLine.ExtendOrTrimBegin(adjacentElevation.AdjustedEndDistance) as Line;
                            referenceLine = referenceLine.ExtendOrTrimEnd(adjacentElevation.AdjustedEndDistance * 2.0) as Line;
                            // Horizontal line at the shoulder's held slope, from station 0 to the
                            // adjacent end station. Its crossing with the reference line is the
                            // station where the shoulder starts to follow the roadway.
                            DPoint3d Pr1 = new DPoint3d(0.0, adjustedCrossSlope1);
                            DPoint3d Pr2 = new DPoint3d(adjacentElevation.AdjustedEndDistance, adjustedCrossSlope1);
                            if (t1.RDPointType == RDSuperPointType.FullSuper)
                            {
                                // When t1 is the full-super point, the shoulder holds its slope on
                                // the t2 side, so the horizontal line uses adjustedCrossSlope2.
                                Pr1.Y = adjustedCrossSlope2;
                                Pr2.Y = adjustedCrossSlope2;
                            }

                            LinearIntersectionCollection intersections = new Line(Pr1, Pr2).Intersect(referenceLine);
                            // With no crossing, finalDistance1 stays 0.0. When t2 is a normal
                            // crown, that zero is caught further down and replaced by t2's
                            // station.
                            if (intersections.Count > 0)
                            {
                                LinearIntersection intersection = intersections.Item(0);
                                // DistanceAlong on the first line, which starts at station 0, is
                                // taken as the station itself.
                                finalDistance1 = intersection.PointOn1.DistanceAlong;
                            }
                        }
                        else
                        {
                            // The length entry is used as an absolute station here, not as an
                            // offset from t1.
                            finalDistance1 = length.Value;
                        }

                        distance1 = DistanceAlongEntry.CreateForUI(finalDistance1);
                        distance2 = DistanceAlongEntry.CreateForUI(t2.Distance);
                        adjustedSlopeEntry1 = SlopeEntry.CreateForUI(adjustedCrossSlope1);
                        adjustedSlopeEntry2 = SlopeEntry.CreateForUI(adjustedCrossSlope2);
                        isFirstShoulder = false;
                        // When the pair runs from full super back to normal crown, the points swap
                        // roles. t1 keeps its station, and the computed station becomes the second
                        // point. A result of 0.0 means no crossing was found, so t2's own station
                        // is used instead.
                        if (t2.RDPointType == RDSuperPointType.NormalCrown)
                        {
                            if (finalDistance1 == 0.0)
                            {
                                finalDistance1 = t2.Distance;
                            }
                            distance1.Value = t1.Distance;
                            distance2.Value = finalDistance1;

                        }
                        targetSuperElevation.AddSuperTransition(distance1, adjustedSlopeEntry1, 
                            new OptionEntry<PivotEdgeType>(pivotEdgeType),
                            new OptionEntry<SuperElevationTransitionType>(t1.Type),
                            new OptionEntry<RDSuperPointType>(t1.RDPointType), t1.NonLinearCurveLength, false);
                        targetSuperElevation.AddSuperTransition(distance2, adjustedSlopeEntry2,
                            new OptionEntry<PivotEdgeType>(pivotEdgeType),
                            new OptionEntry<SuperElevationTransitionType>(t2.Type),
                            new OptionEntry<RDSuperPointType>(t2.RDPointType), t2.NonLinearCurveLength, false);
                    }
                }

                targetSuperElevation.AddSuperTransition(endDistance, SlopeEntry.CreateForUI(crossSlope),
                    new OptionEntry<PivotEdgeType>(pivotEdgeType),
                    new OptionEntry<SuperElevationTransitionType>(SuperElevationTransitionType.Linear),
                    new OptionEntry<RDSuperPointType>(RDSuperPointType.NormalCrown), 0.0, false);

                adjacentElevation.ParentSuperElevationSection.EndCompute();

                return true;
            }
            return false;
        }


    }

    public class TransitionOverlapOptions
    {
        private XmlElement m_xmlElement;
        private List<CurveAdjustmentOption> m_reverseCurveAdjustments = new List<CurveAdjustmentOption>();
        private List<CurveAdjustmentOption> m_curveCurveAdjustments = new List<CurveAdjustmentOption>();

        public TransitionOverlapOptions(XmlElement xmlElement)
        {
            m_xmlElement = xmlElement;
            // Children with any other name are ignored. A child whose name matches but is not an
            // element is passed as null.
            foreach (XmlNode childNode in m_xmlElement.ChildNodes)
            {
                if (childNode.Name == "ReverseCurveAdjustmentOption")
                {
                    CurveAdjustmentOption newOption =
                        new CurveAdjustmentOption(childNode as XmlElement);
                    m_reverseCurveAdjustments.Add(newOption);
                }
                else if (childNode.Name == "CurveCurveAdjustmentOption")
                {
                    CurveAdjustmentOption newOption =
                        new CurveAdjustmentOption(childNode as XmlElement);
                    m_curveCurveAdjustments.Add(newOption);
                }
            }
        }

        public TransitionOverlapOptions()
        {
        }
        public List<CurveAdjustmentOption> ReverseCurveAdjustments
        {
            get { return m_reverseCurveAdjustments; }
        }
        public List<CurveAdjustmentOption> CurveCurveAdjustments
        {
            get { return m_curveCurveAdjustments; }
        }
        /// <summary>
        /// Reverse-curve options are written before curve-curve options. Each option's own element
        /// name lets the constructor sort them back into the right list.
        /// </summary>
        public XmlElement CreateXmlElement(XmlDocument doc)
        {
            XmlElement elem =
                doc.CreateElement("TransitionOverlapOptions", "OpenRoads");
            foreach (CurveAdjustmentOption option in m_reverseCurveAdjustments)
            {
                elem.AppendChild(option.CreateXmlElement(doc));
            }
            foreach (CurveAdjustmentOption option in m_curveCurveAdjustments)
            {
                elem.AppendChild(option.CreateXmlElement(doc));
            }
            return elem;
        }
        public void ClearReverseCurveAdjustmentOptions()
        {
            m_reverseCurveAdjustments.Clear();
        }
        public void ClearCurveCurveAdjustmentOptions()
        {
            m_curveCurveAdjustments.Clear();
        }
        public void AddReverseCurveAdjustmentOption(double minGap,
            string type, string desc, List<Variable> variables,
            List<AdjustedOverlapStation> adjustedOverlapStations)
        {
            CurveAdjustmentOption newOption =
                new CurveAdjustmentOption(CurveAdjustmentOptionType.ReverseCurve,
                minGap, type, desc, variables, adjustedOverlapStations);
            m_reverseCurveAdjustments.Add(newOption);
        }

        public void AddReverseCurveAdjustmentOption(CurveAdjustmentOption newOption)
        {

            m_reverseCurveAdjustments.Add(newOption);
        }

        public void AddCurveCurveAdjustmentOption(double minGap,
            string type, string desc, List<Variable> variables,
            List<AdjustedOverlapStation> adjustedOverlapStations)
        {
            CurveAdjustmentOption newOption =
                new CurveAdjustmentOption(CurveAdjustmentOptionType.CurveCurve,
                minGap, type, desc, variables, adjustedOverlapStations);
            m_curveCurveAdjustments.Add(newOption);
        }
        public void AddCurveCurveAdjustmentOption(CurveAdjustmentOption newOption)
        {
            m_curveCurveAdjustments.Add(newOption);
        }
    }
}
