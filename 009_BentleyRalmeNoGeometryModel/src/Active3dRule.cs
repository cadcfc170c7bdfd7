namespace Bentley.RalmeNo.GeometryModel
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Bentley.RalmeNo.Geometry.ParametricCell;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.RalmeNo.Geometry;
    using ManagementModel = Bentley.RalmeNo.Objects.RuleManagement;

    /// <summary>
    /// Object responsible to create the active 3d representation of a 2D linear construction.
    /// </summary>
    internal abstract class Active3dRule : ICheckIntegrityReporter
    {
        #region Public members
        /// <summary>
        /// Stroking settings start at the shared defaults; SetStrokingParameters overwrites all of
        /// them together.
        /// </summary>
        private double m_linearStroking = Helpers.DefaultLinearStroking;
        private double m_curveStroking = Helpers.DefaultCurveStroking;
        private double m_profileCurveStroking = Helpers.DefaultProfileStroking;

        /// <summary>Stroking method. </summary>
        /// <value> Defines the stroking method applied to a linear construction. </value>
        /// <note> Internal_OR_External - Invisible_OR_Visible - Read_OR_ReadWrite - Intrinsic_OR_(Derived|Evaluated) - Volatile_OR_(Multicapable) </note>
        public OptionEntry<StrokingMethod> StrokingMethodOption
        {
            get { return m_strokeMethod; }
            set { m_strokeMethod = value; }
        }

        /// <summary>Method of stroking by step. </summary>
        /// <value> Defines how step stroking is applied to a linear construction. </value>
        public OptionEntry<StrokingByStepMethod> StrokingByStepMethodOption
        {
            get { return m_strokeByStepMethod; }
            set { m_strokeByStepMethod = value; }
        }

        /// <summary>Stroke by chord profile threshold parameter. </summary>
        /// <value> Defines the chord threshold that is used for stroking of horizontallly curved portions of the profile. </value>
        public double ProfileStroking
        {
            get { return m_profileCurveStroking; }
            set { m_profileCurveStroking = value; }
        }

        /// <summary>
        /// Vertical fileter parameters.
        /// <para>
        /// Note: Lower elevation end regions that fall outside this tolerance as compared to <see cref="ProfileStroking"/> tolerance.
        /// </para></summary>
        /// <value> Defines the point by point vertical filter tolerance, when extending low coplanar geometry to high coplanar geometry. </value>
        public double VerticalFilterTolerance
        {
            get { return m_verticalFilterTolerance; }
            set { m_verticalFilterTolerance = value; }
        }

        /// <summary>
        /// Horizontal Fileter parameters.
        /// <para>
        /// Note: Lower elevation end regions that fall outside this tolerance as compared to <see cref="ProfileStroking"/> tolerance.
        /// </para></summary>
        /// <value> Defines the point by point horizontal filter tolerance, when extending low coplanar geometry to high coplanar geometry. </value>
        public double HorizontalFilterTolerance
        {
            get { return m_horizontalFilterTolerance; }
            set { m_horizontalFilterTolerance = value; }
        }

        /// <summary>
        /// This is a weighting factor used within <see cref="GetLinearPointCollection"/> method.
        /// if value greater than zero then the <see cref="StrokingMethodOption"/> is used to evaluate stroking method is used to <see cref="GetLinearPointCollection"/>.
        /// </summary>
        /// <value> Defines the point by point stroking of linear elements. </value>
        public double LinearStroking
        {
            get { return m_linearStroking; }
            set { m_linearStroking = value; }
        }

        /// <summary>
        /// <para>
        /// Note: This method can be considered as advanced use.  It is a specific function derived the first line of geomoetry and nested spiral or curve of the body.
        /// <para>
        /// They used within <see cref="GetLinearPointCollection"/> method. If value greater than zero then the curve chord stroking is applied.
        /// </para>
        /// <para>
        /// WARNING: Highly accurate stroking data (less than 0.1) can lead to significant run time performance issues with the live
        /// harvesting of the body points.
        /// </para></summary>
        /// <returns> Returns curve stroking factor for geometry that falls between two horizontally connecting linear elements or lines.</returns>
        public double CurveStroking
        {
            get { return m_curveStroking; }
            set { m_curveStroking = value; }
        }

        /// <summary>Instance Id of the rule that guided the construction of the body
        /// </summary>
        /// <note> Internal_OR_External - Invisible_OR_Visible - ReadWrite_OR_Read - (Intrinsic_OR_Evaluated) - (Volatile_OR_Persistable) </note>
        public string InstanceId { get { return m_instanceId; } }

        internal void SetInstanceId(string instanceId)
        {
            m_instanceId = instanceId;
        }

        #endregion

        #region Internal Properties

        /// <summary>
        /// This LinearEntity2dInPlan that either reference a catalogue item element child of the base catalogue item element or a construction against the base catalogue item element
        /// </summary>
        internal LinearEntity2dInPlan PlanElement { get { return m_linearEntity2dInPlanHolder.ObjectReference as LinearEntity2dInPlan; } }

        /// <summary>
        /// Gets the linear element used within the profile instance for constructing the active body representation within the model
        /// </summary>
        internal ProfileEntity ActiveProfileEntity { get { return (m_activeProfileEntityHolder.ObjectReference as ProfileEntity); } }

        internal void SetActiveProfile(ProfileEntity activeProfile)
        {
            m_activeProfileEntityHolder.ObjectReference = activeProfile;
        }

        #endregion

        #region Protected members

        /// <summary>
        /// Builds the 3D point list in a fixed order. First step or connection-point sampling, then
        /// chord refinement, then profile chord refinement, then high and low points. After that
        /// comes clipping to the profile-defined range, Z assignment, and finally filtering. Each
        /// stage receives the previous collection, so changing the order changes which points
        /// survive. A null compound returns null.
        /// </summary>
        protected LinearPointCollection GetLinearPointCollectionInternal(CompoundElement compound)
        {
            LinearPointCollection pointCollection = null;
            bool bModified = false, eModified = false;

            if (compound == null)
                return null;

            // A positive linear stroking uses step sampling; zero or a negative value falls back
            // to connection points only.
            if (m_linearStroking > 0.0)
            {
                pointCollection = compound.StrokeByStep(m_linearStroking, StrokingByStepMethodOption.Value);
            }
            else
            {
                pointCollection = compound.StrokeByConnectionPoints(ConnectionPointTypes.All);
            }

            // Chord refinement runs only for positive tolerances, so zero disables that stage.
            if (m_curveStroking > 0.0)
                pointCollection = compound.StrokeByChord(m_curveStroking, pointCollection);

            if (m_profileCurveStroking > 0.0)
                pointCollection = compound.StrokeByProfileChord(m_profileCurveStroking, pointCollection);

            // High and low points of the profile are always added, so vertical extremes survive
            // coarse stroking.
            pointCollection = compound.GetHighLowPoints(ProfileHighLowPointMode.AllComponents, true, pointCollection);

            double beginPtDist = 0.0;
            double endPtDst = compound.PlanDefinition.Length;
            LinearPoint beginPt;
            // When the profile starts after plan distance 0, the begin point moves to the profile
            // start, because Z is undefined before it.
            if (!ComparisonHelpers.DistancesNearEqual(0, compound.GetProfileDefinedStartDistance()))
            {
                bModified = true;
                beginPtDist = compound.GetProfileDefinedStartDistance();
                beginPt = compound.PlanDefinition.GetPointAtDistanceOffset(beginPtDist, 0);
            }
            else
                beginPt = compound.PlanDefinition.StartPoint;

            LinearPoint endPt;
            // Likewise, when the profile ends before the plan length, the end point is pulled back
            // to the profile end.
            if (!ComparisonHelpers.DistancesNearEqual(compound.PlanDefinition.Length, compound.GetProfileDefinedEndDistance()))
            {
                eModified = true;
                endPtDst = compound.GetProfileDefinedEndDistance();
                endPt = compound.PlanDefinition.GetPointAtDistanceOffset(endPtDst, 0);
            }
            else
                endPt = compound.PlanDefinition.EndPoint;

            // The clipped ends are inserted before duplicates are removed, so an inserted point
            // that lands on an existing vertex is collapsed. The range is then cut to the two end
            // parameters.
            if (bModified || eModified)
            {
                pointCollection.InsertPoint(beginPt.Coordinates, true);
                pointCollection.InsertPoint(endPt.Coordinates, true);

                pointCollection.RemoveDuplicates(Helpers.DefaultPointToPointTolerance);
                pointCollection.SetRangeByParam(beginPt.Parameter, endPt.Parameter);
            }
            else
                pointCollection.RemoveDuplicates(Helpers.DefaultPointToPointTolerance);


            // Z is set only after clipping, so every remaining point lies where the profile is
            // defined.
            compound.SetPointsZ(pointCollection);

            // Filtering needs a positive vertical tolerance. With no horizontal tolerance, the
            // compound length is passed in its place; with both positive, both are used. Any other
            // combination skips filtering.
            if (m_horizontalFilterTolerance==0.0d && m_verticalFilterTolerance > 0.0d)
            {
                pointCollection.FilterByVertical(compound.Length, m_verticalFilterTolerance);
            }
            else if (m_horizontalFilterTolerance>0.0d && m_verticalFilterTolerance>0.0d)
            {
                pointCollection.FilterByVertical(m_horizontalFilterTolerance, m_verticalFilterTolerance);
            }

            return pointCollection;
        }

        #endregion

        #region Public members
        /// <summary>
        /// Set the linear entity3d stroking tolerance value.
        /// </summary>
        /// <param name="strokeParamaters">The stroking variables</param>
        public void SetStrokingParameters(StrokingParameters strokeParamaters)
        {
            // Copies every stroking field at once so the rule never mixes old and new settings;
            // GetStrokingParameters returns the same set.
            m_strokeMethod.Value = strokeParamaters.StrokingMethodOption;
            m_strokeByStepMethod.Value = strokeParamaters.StrokingByStepMethodOption;
            m_linearStroking = strokeParamaters.LinearStroking;
            m_profileCurveStroking = strokeParamaters.ProfileStroking;
            m_curveStroking = strokeParamaters.CurveStroking;
            m_verticalFilterTolerance = strokeParamaters.VerticalFilterTolerance;
            m_horizontalFilterTolerance = strokeParamaters.HorizontalFilterTolerance;
        }

        /// <summary>
        /// Get the linear entity3d stroking tolerance parameters.  These represent the optimization state of the LE3d.
        /// A point collection generated by <see cref="G:Bentley.RalmeNo.Geometry.Services.TwoDSpace.GetLinearPointCollection"/> is a good way of determining if tolerances are set too high and will cause inacurrate results;
        /// </summary>
        /// <returns>Strokingparamters</returns>
        public StrokingParameters GetStrokingParameters()
        {
            return new StrokingParameters()
            { StrokingMethodOption = m_strokeMethod.Value, StrokingByStepMethodOption = m_strokeByStepMethod.Value, LinearStroking = m_linearStroking, ProfileStroking = m_profileCurveStroking, CurveStroking = m_curveStroking, VerticalFilterTolerance = m_verticalFilterTolerance, HorizontalFilterTolerance = m_horizontalFilterTolerance };
        }

        /// <summary>
        /// Retreive a collection of points that represent the line work points of the linear entity3d.
        /// </summary>
        /// <returns>Linear point collection.</returns>
        public LinearPointCollection GetLinearPointCollection()
        {
            return GetLinearPointCollectionInternal(CompoundElement);
        }

        #endregion

        #region Internal Members

        /// <summary>
        /// Gets the compound element created from the active3d projected horizontal element <see cref="LinearEntity2dInPlan.BaseIntervalExtendedGeometry"/> and active <see cref="ActiveProfileEntity"/>. 
        /// Methods such as <see cref="G:GetLinearPointCollection"/> operate on this element.  If the object isn't in a coherent state or the profile stored at = 0 length then it will return <see langword="null" />.
        /// </summary>
        public CompoundElement CompoundElement
        {
            get
            {
                // This reads PlanElement before the profile null check; a missing plan
                // reference leaves planGeometry null, so null is returned below.
                LinearElement planGeometry = this.PlanElement == null ? null : this.PlanElement.BaseIntervalExtendedGeometry;

                //Warning: Clone call should be performed since the geometry shifted below should not be persisted back to the ModelObject
                if (this.ActiveProfileEntity == null)
                    return null;

                // The profile is cloned because the shift below must not be written back to the
                // stored profile entity.
                LinearElement profileGeometry = ActiveProfileEntity.ProfileGeometry.Clone() as ProfileElement;

                if (planGeometry == null || profileGeometry == null)
                    return null;

                // A zero-length profile gives no usable elevations, so no compound is built.
                if (ComparisonHelpers.DistancesNearEqual(profileGeometry.Length, 0))
                    return null;

                // When the plan is extended beyond its base geometry, the profile is shifted along
                // X by the opposite amount, so its stations stay aligned with the extended plan's
                // distances.
                double offsetFactor = Helpers.GetProfileShiftForExtendedGeoemtry(this.PlanElement.BaseGeometry, this.PlanElement.BaseIntervalExtendedGeometry);

                if (offsetFactor != 0)
                    profileGeometry = (profileGeometry as ProfileElement).GetShiftedProfileAlongX(-1 * offsetFactor);

                return new CompoundElement(planGeometry, profileGeometry as ProfileElement);

            }
        }

        #region Object Holders

        internal IObjectHolder ActiveProfileEntityHolder
        {
            get { return m_activeProfileEntityHolder; }
            set { m_activeProfileEntityHolder = value; }
        }

        internal IObjectHolder ParentLinearEntity2dInPlanHolder
        {
            get { return m_linearEntity2dInPlanHolder; }
            set { m_linearEntity2dInPlanHolder = value; }
        }

        /// <summary>
        /// Reports a rule whose plan reference is missing; Repair does nothing, so the log entry
        /// stays until the reference is restored.
        /// </summary>
        void ICheckIntegrityReporter.CheckIntegrity(ModelIntegrityReport report)
        {
            if (!m_linearEntity2dInPlanHolder.IsReferenceDefined)
                report.AddLog(true, this, "Missing Associated Plan");
        }

        ReparationStatus ICheckIntegrityReporter.Repair()
        {
            return ReparationStatus.None;
        }

        bool ICheckIntegrityReporter.IsCertified
        {
            get { return false; }
        }
        #endregion //Object holders

        #endregion

        [DoNotCopy]
        private string m_instanceId;

        private double m_verticalFilterTolerance;
        private double m_horizontalFilterTolerance;

        private OptionEntry<StrokingByStepMethod> m_strokeByStepMethod = new OptionEntry<StrokingByStepMethod>(StrokingByStepMethod.Finegrained);
        private OptionEntry<StrokingMethod> m_strokeMethod = new OptionEntry<StrokingMethod>(StrokingMethod.HorizontalPObyPO);
        private IObjectHolder m_linearEntity2dInPlanHolder = new ObjectHolder();
        private IObjectHolder m_activeProfileEntityHolder = new ObjectHolder();

        #region Construction

        /// <summary>
        /// Don't use - Object holder CLR instance initialization
        /// </summary>
        internal Active3dRule() { }

        internal Active3dRule(ProfileEntity activeProfile)
        {
            m_activeProfileEntityHolder.ObjectReference = activeProfile;
        }

        /// <summary>
        /// This method is the sole work horse of the active 3d shaping
        /// </summary>
        /// <param name="factory"></param>
        /// <param name="evalTargetGeometry"></param>
        public abstract void ConstructLinearEntity3d(ILinearEntity3dFactory factory, bool evalTargetGeometry);

        public abstract void ConstructLinearEntity3d(LinearEntity3d template);

        #endregion
    }

    internal class Active3dByExisting3dRule : Active3dRule, ManagementModel.IModelRule, ManagementModel.IRule
    {
        #region Construction

        /// <summary>
        /// Don't use - Object holder CLR instance initialization
        /// </summary>
        protected Active3dByExisting3dRule()
        {
        }

        internal static Active3dByExisting3dRule Create()
        {
            return new Active3dByExisting3dRule();
        }

        internal Active3dByExisting3dRule(ProfileEntity activeProfile)
            :
            base(activeProfile)
        {
        }

        public override void ConstructLinearEntity3d(ILinearEntity3dFactory factory, bool evalTargetGeometry)
        {
        
        }

        /// <summary>
        /// Adopts an existing 3D entity by making it the plan element's active 3D entity instead of
        /// constructing a new one.
        /// </summary>
        public override void ConstructLinearEntity3d(LinearEntity3d template)
        {
            (this.ParentLinearEntity2dInPlanHolder.ObjectReference as LinearEntity2dInPlan).ActiveLinearEntity3dHolder.ObjectReference = template;
        }
        #endregion Construction

        #region IModelRule Members

        /// <summary>
        /// When the active 3D relationship of this rule's plan element is deleted, the plan element
        /// is marked for deletion and persisted. The first matching event is enough, so the loop
        /// stops there.
        /// </summary>
        RuleEvaluationReport ManagementModel.IModelRule.Evaluate(IObjectTracker objectTracker, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo transactionInfo)
        {
            foreach (ObjectChangeInfo changeInfo in changeEvents)
            {
                if (changeInfo.CLRObject == PlanElement && changeInfo.IsOnRelationship
                    && changeInfo.RelationshipChangeInfo.RelationClass.Name == "LinearEntity2dInPlan__LinearEntity3d_Active"
                    && changeInfo.RelationshipChangeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.DeletedInDataset)
                {
                    objectTracker.MarkForDeletion(PlanElement);
                    objectTracker.PersistChanges(PlanElement);
                    break;
                }
            }
            return new RuleEvaluationReport();
        }

        #endregion

        #region IRule Members

        ManagementModel.ISynchronizableRule ManagementModel.IRule.AsSynchronizable
        {
            get { return null; }
        }

        /// <summary>
        /// The rule is not evaluated on creation or in read-only mode; only the relationship
        /// deletion checked in HasImpact triggers it.
        /// </summary>
        bool ManagementModel.IRule.EvaluateOnNew
        {
            get { return false; }
        }

        bool ManagementModel.IRule.EvaluateWhenReadOnly
        {
            get { return false; }
        }

        ManagementModel.EvaluationMode ManagementModel.IRule.EvaluationMode
        {
            get { return Objects.RuleManagement.EvaluationMode.Active; }
        }

        IEnumerable<RuleImpactOnTarget> ManagementModel.IRule.GetImpactOnTargets()
        {
            yield break;
        }

        bool ManagementModel.IRule.HasImpact(Objects.ObjectChangeInfo changeInfo)
        {
            // Must match the condition in Evaluate; if the two differ, the rule is either
            // triggered without acting or misses the deletion.
            if (changeInfo.CLRObject == PlanElement && changeInfo.IsOnRelationship
                    && changeInfo.RelationshipChangeInfo.RelationClass.Name == "LinearEntity2dInPlan__LinearEntity3d_Active"
                    && changeInfo.RelationshipChangeInfo.Action == Bentley.EC.Persistence.ChangeSetElementState.DeletedInDataset)
            {
                return true;
            }

            return false;
        }

        bool ManagementModel.IRule.IsInterestedByPresentationChanges
        {
            get { return false; }
        }

        bool ManagementModel.IRule.IsInterestedByChangeForPresentation
        {
            get { return false; }
        }

        ManagementModel.RuleState ManagementModel.IRule.RuleState
        {
            get { return Objects.RuleManagement.RuleState.Full; }
            set { }
        }

        IEnumerable<RuleInterestReference> ManagementModel.IRule.GetInterests()
        {
            yield break;
        }

        bool ManagementModel.IRule.CanHaveManyInterests
        {
            get { return false; }
        }

        #endregion
    }
}
