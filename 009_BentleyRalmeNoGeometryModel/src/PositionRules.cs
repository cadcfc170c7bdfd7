using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {
    #region DistanceParameterToPointElement2dLinearEntity2dPositionRule

    /// <summary>
    /// Represents the rule for DistanceParameterToPointElement2dLinearEntity2dPositionRule.
    /// </summary>
    public class DistanceParameterToPointElement2dLinearEntity2dPositionRule : DistanceParameterRule
        {
        /// <summary>
        /// The enumeration of reference tag.
        /// </summary>
        private enum ReferenceTag
            {
            /// <summary>
            /// Tag values are the keys the references are stored under; changing them would break
            /// lookup of rules already saved.
            /// </summary>
            ReferencedPointEntity2d = 0,
            ReferencedLinearEntity2d = 1,
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DistanceParameterToPointElement2dLinearEntity2dPositionRule</code> class.
        /// </summary>
        protected DistanceParameterToPointElement2dLinearEntity2dPositionRule() : base() 
            { }

        /// <summary>
        /// Creates a new instance of <code>Bentley.RalmeNo.GeometryModel.DistanceParameterToPointElement2dLinearEntity2dPositionRule</code> class.
        /// </summary>
        /// <returns>A new <code>DistanceParameterToPointElement2dLinearEntity2dPositionRule</code>.</returns>
        internal static DistanceParameterToPointElement2dLinearEntity2dPositionRule Create()
            {
            return new DistanceParameterToPointElement2dLinearEntity2dPositionRule();
            }


        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DistanceParameterToPointElement2dLinearEntity2dPositionRule</code> class.
        /// </summary>
        /// <param name="referencePnt2d"><code>PointEntity2d</code> to create rule.</param>
        /// <param name="referenceElem"><code>LinearEntity2d</code> to create rule.</param>
        /// <param name="targetDistanceParameter"><code>SignedDistanceParameter</code> to create rule.</param>
        /// <param name="civilModel"><code>CivilModel</code> which the rule belongs to.</param>
        public DistanceParameterToPointElement2dLinearEntity2dPositionRule(PointEntity2d referencePnt2d, LinearEntity2d referenceElem,
            SignedDistanceParameter targetDistanceParameter, CivilModel civilModel) :
            base(targetDistanceParameter, civilModel)
            {
            // Both references are mandatory, so the rule is reevaluated when either the point or
            // the alignment changes.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPointEntity2d, referencePnt2d);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearEntity2d, referenceElem);
            }

        /// <summary>
        /// Adds a distance parameter.
        /// </summary>
        /// <returns>A <code>SignedDistanceParameter</code>.</returns>
        public override SignedDistanceParameter ConstructTarget()
            {
            // Replaces the target parameter with a new one holding the computed distance, then
            // returns that new target.
            SetTargetDistanceParameter(ComputeDistance());
            return TargetDistanceParameter;
            }

        /// <summary>
        /// Gets <code>PointEntity</code> data associated with reference point.
        /// </summary>
        public PointEntity2d ReferencePoint
            {
            get { return GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.ReferencedPointEntity2d); }
            }

        /// <summary>
        /// Gets <code>LinearEntity2d</code> data associated with reference element.
        /// </summary>
        public LinearEntity2d ReferenceElement
            {
            get { return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.ReferencedLinearEntity2d); }
            }


        /// <summary>
        ///  computes the distance parameter to a <code>PointEntity2d</code> for a <code>LinearEntity2d</code>.
        /// </summary>
        /// <returns>Distance parameter to a <code>PointEntity2d</code> for a <code>LinearEntity2d</code>.</returns>
        private double ComputeDistance()
            {
            // The point is dropped perpendicular onto the alignment and the distance along it is
            // used. A point 3 units left of station 120 gives 120.
            return ReferenceElement.Geometry.ProjectPointOnPerpendicular(ReferencePoint.Coordinates).DistanceAlong;
            }

        /// <summary>
        /// Checks the model integrity.
        /// </summary>
        /// <param name="report">The integrity report containing where the object is used.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            // Only the point is checked here; a missing alignment is not reported by this rule.
            base.CheckIntegrity(report);
            if (null == ReferencePoint)
                report.AddLog(true, this, " : Missing ReferencePoint.");
            }

        /// <summary>
        /// Evaluates the distance.
        /// </summary>
        /// <param name="objectSpace">The object space where to store reports.</param>
        /// <param name="changeEvents">The sequence of change events to process.</param>
        /// <param name="info">Information about the dependency chain that has caused this rule to be reevaluated.
        /// If <code>null</code>, the rule has been evaluated for another reason, e.g. to process incoming events
        /// that have nothing to do with the changes to this rule evaluations inputs.</param>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            // Writes the new distance into the existing target and persists it, unlike
            // ConstructTarget, which replaces the target.
            SetDistanceParameter(objectSpace, ComputeDistance());
            return new RuleEvaluationReport(RuleProcessingStatus.Success);
            }
        }

    #endregion

    #region DistanceParameterToPointElement2dLinearEntity2dOffsetRule

    /// <summary>
    /// Represents the rule for DistanceParameterToPointElement2dLinearEntity2dOffsetRule.
    /// </summary>
    public class DistanceParameterToPointElement2dLinearEntity2dOffsetRule : DistanceParameterRule, IParameterReferencingLinearEntity2dRule
        {
        /// <summary>
        /// The enumeration of reference tag.
        /// </summary>
        private enum ReferenceTag
            {
            /// <summary>
            /// Stored tag values; they must stay stable so saved rules still find their point and
            /// alignment.
            /// </summary>
            ReferencedPointEntity2d = 0,
            ReferencedLinearEntity2d = 1,
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DistanceParameterToPointElement2dLinearEntity2dOffsetRule</code> class.
        /// </summary>
        protected DistanceParameterToPointElement2dLinearEntity2dOffsetRule()
            : base()
            { }

        /// <summary>
        /// Creates a new instance of <code>Bentley.RalmeNo.GeometryModel.DistanceParameterToPointElement2dLinearEntity2dOffsetRule</code> class.
        /// </summary>
        /// <returns>A new <code>DistanceParameterToPointElement2dLinearEntity2dOffsetRule</code>.</returns>
        internal static DistanceParameterToPointElement2dLinearEntity2dOffsetRule Create()
            {
            return new DistanceParameterToPointElement2dLinearEntity2dOffsetRule();
            }


        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DistanceParameterToPointElement2dLinearEntity2dOffsetRule</code> class.
        /// </summary>
        /// <param name="referencePnt2d"><code>PointEntity2d</code> to create rule.</param>
        /// <param name="referenceElem"><code>LinearEntity2d</code> to create rule.</param>
        /// <param name="targetDistanceParameter"><code>SignedDistanceParameter</code> to create rule.</param>
        /// <param name="civilModel"><code>CivilModel</code> which the rule belongs to.</param>
        public DistanceParameterToPointElement2dLinearEntity2dOffsetRule(PointEntity2d referencePnt2d, LinearEntity2d referenceElem,
            SignedDistanceParameter targetDistanceParameter, CivilModel civilModel) : 
            base(targetDistanceParameter, civilModel)
            {
            // Both inputs are mandatory references, so a change to either triggers reevaluation.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPointEntity2d, referencePnt2d);
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearEntity2d, referenceElem);
            }

        /// <summary>
        /// Adds a distance parameter.
        /// </summary>
        /// <returns>A <code>SignedDistanceParameter</code>.</returns>
        public override SignedDistanceParameter ConstructTarget()
            {
            // Creates a fresh target parameter from the computed offset and hands it back.
            SetTargetDistanceParameter(ComputeDistance());
            return TargetDistanceParameter;
            }

        /// <summary>
        /// Gets <code>PointEntity</code> data associated with reference point.
        /// </summary>
        public PointEntity2d ReferencePoint
            {
            get { return GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.ReferencedPointEntity2d); }
            }

        /// <summary>
        /// Gets <code>LinearEntity2d</code> data associated with reference element.
        /// </summary>
        public LinearEntity2d ReferenceElement
            {
            get { return GetReferenceEntity<LinearEntity2d>((uint)ReferenceTag.ReferencedLinearEntity2d); }
            }

        /// <summary>
        /// Replaces the reference element.
        /// </summary>
        /// <param name="newReference">New reference element.</param>
        /// <param name="reverse">Indicates whether the new reference is reversed.</param>
        public void ReplaceReferenceElement(LinearEntity2d newReference, bool reverse)
            {
            // The reverse flag is not used here, so the offset keeps its sign when the alignment
            // is swapped.
            ReplaceReferenceEntity((uint)ReferenceTag.ReferencedLinearEntity2d, ReferenceElement, newReference);
            }

        /// <summary>
        ///  computes the offset of the reference point from the reference element.
        /// </summary>
        /// <returns>the computed offset value.</returns>
        private double ComputeDistance()
            {
            // The perpendicular foot can fall beyond either end of the alignment.
            LinearPoint lp = ReferenceElement.Geometry.ProjectPointOnPerpendicular(ReferencePoint.Coordinates);
            // Past an end the offset is measured from the extended alignment, so points outside
            // its length still get a signed offset.
            if (lp.IsOnExtension)
                {
                return lp.OffsetOnExtension;
                }
            else
                {
                // Inside the alignment the ordinary signed offset is used, for example minus 2.5
                // for a point 2.5 units on the negative side.
                return lp.Offset;
                }
            }

        /// <summary>
        /// Checks the model integrity.
        /// </summary>
        /// <param name="report">The integrity report containing where the object is used.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            base.CheckIntegrity(report);
            if (null == ReferenceElement)
                report.AddLog(true, this, " : Missing ReferenceElement.");
            if (null == ReferencePoint)
                report.AddLog(true, this, " : Missing ReferencePoint.");
            }

        /// <summary>
        /// Evaluates the offset.
        /// </summary>
        /// <param name="objectSpace">The object space where to store reports.</param>
        /// <param name="changeEvents">The sequence of change events to process.</param>
        /// <param name="info">Information about the dependency chain that has caused this rule to be reevaluated.
        /// If <code>null</code>, the rule has been evaluated for another reason, e.g. to process incoming events
        /// that have nothing to do with the changes to this rule evaluations inputs.</param>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            // Updates the existing target in place and persists it through the object tracker.
            SetDistanceParameter(objectSpace, ComputeDistance());
            return new RuleEvaluationReport(RuleProcessingStatus.Success);
            }
        }

    #endregion
    }
