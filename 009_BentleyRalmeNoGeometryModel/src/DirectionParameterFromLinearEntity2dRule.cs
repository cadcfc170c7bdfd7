using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    #region DirectionParameterFromLinearEntity2dRule

    /// <summary>
    /// Represents the rule for DirectionParameterFromLinearEntity2dRule.
    /// </summary>
    public class DirectionParameterFromLinearEntity2dRule : DirectionParameterRule, IParameterReferencingLinearEntity2dRule
        {
        /// <summary>
        /// The enumeration of reference tag.
        /// </summary>
        private enum ReferenceTag
            {
            /// <summary>
            /// Stored tag values; the order of the constructor calls below does not matter, but
            /// these numbers must stay fixed.
            /// </summary>
            StartReferencedPointEntity2d = 0,
            ReferencedLinearEntity2d = 1,
            SkewAngle = 2,
            }

        /// <summary>
        /// The enumeration of target tag.
        /// </summary>
        private enum TargetTag
            {
            /// <summary>
            /// Target tag starts at 10, apart from the reference tags.
            /// </summary>
            Direction = 10,
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DirectionParameterFromLinearEntity2dRule</code> class.
        /// </summary>
        protected DirectionParameterFromLinearEntity2dRule()
            : base()
            { }

        /// <summary>
        /// Creates a new instance of <code>Bentley.RalmeNo.GeometryModel.DirectionParameterFromLinearEntity2dRule</code> class.
        /// </summary>
        /// <returns>A new <code>DirectionParameterFromLinearEntity2dRule</code>.</returns>
        internal static DirectionParameterFromLinearEntity2dRule Create()
            {
            return new DirectionParameterFromLinearEntity2dRule();
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DirectionParameterFromLinearEntity2dRule</code> class.
        /// </summary>
        /// <param name="referenceLinearEntity2d"><code>LinearEntity2d</code> to create rule.</param>
        /// <param name="startReferencePnt2d"><code>PointEntity2d</code> to create rule.</param>
        /// <param name="skewAngle"><code>AngleParameter</code> to create rule.</param>
        public DirectionParameterFromLinearEntity2dRule(LinearEntity2d referenceLinearEntity2d, PointEntity2d startReferencePnt2d,
            AngleParameter skewAngle)
            : base()
            {
            // All three inputs are mandatory, so a change to the alignment, point or skew angle
            // reevaluates the direction.
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearEntity2d, referenceLinearEntity2d);
            AddMandatoryReferenceEntity((uint)ReferenceTag.StartReferencedPointEntity2d, startReferencePnt2d);
            AddMandatoryReferenceEntity((uint)ReferenceTag.SkewAngle, skewAngle);
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DirectionParameterFromLinearEntity2dRule</code> class.
        /// </summary>
        /// <param name="referenceLinearEntity2d"><code>LinearEntity2d</code> to create rule.</param>
        /// <param name="startReferencePnt2d"><code>PointEntity2d</code> to create rule.</param>
        /// <param name="skewAngle"><code>AngleParameter</code> to create rule.</param>
        /// <param name="targetDirectionParameter"><code>DirectionParameter</code> to create rule. Cannot be <code>null</code>.</param>
        public DirectionParameterFromLinearEntity2dRule(LinearEntity2d referenceLinearEntity2d, PointEntity2d startReferencePnt2d,
            AngleParameter skewAngle, DirectionParameter targetDirectionParameter) :
            base(targetDirectionParameter)
            {
            AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedLinearEntity2d, referenceLinearEntity2d);
            AddMandatoryReferenceEntity((uint)ReferenceTag.StartReferencedPointEntity2d, startReferencePnt2d);
            AddMandatoryReferenceEntity((uint)ReferenceTag.SkewAngle, skewAngle);
            // Runs only after all three references are added, because the direction needs each of
            // them.
            UpdateTarget();
            }

        /// <summary>
        /// Adds a direction parameter.
        /// </summary>
        /// <returns>A <code>DirectionParameter</code>.</returns>
        public override DirectionParameter ConstructTarget()
            {
            // Returns a new parameter and does not touch the current target.
            return new DirectionParameter(ComputeDirection());
            }

        /// <summary>
        /// Updates the direction from <code>LinearEntity2d</code>.
        /// </summary>
        public void UpdateTarget()
            {
            // Writes into the existing target in place; the target must already be set.
            TargetDirectionParameter.Direction = ComputeDirection();
            }

        /// <summary>
        /// Gets <code>PointEntity</code> data associated with the starting point.
        /// </summary>
        public PointEntity2d StartReferencePoint
            {
            get { return GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.StartReferencedPointEntity2d); }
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
        /// <param name="reverse">Indicates whether the skew angle is reversed.</param>
        public void ReplaceReferenceElement(LinearEntity2d newReference, bool reverse)
            {
            // Swaps the alignment under the same tag so the skew angle and point are kept.
            ReplaceReferenceEntity((uint)ReferenceTag.ReferencedLinearEntity2d, ReferenceElement, newReference);
            if (reverse)
                {
                // A reversed alignment runs the other way, so adding half a turn keeps the
                // resulting direction pointing the same way. A skew of 0.5 becomes about 3.64
                // radians, then normalized.
                SkewAngle.Angle = BCMath.NormalizeAngle(SkewAngle.Angle + Math.PI);
                }
            }

        /// <summary>
        /// Gets the skew angle.
        /// </summary>
        public AngleParameter SkewAngle
            {
            get { return GetReferenceEntity<AngleParameter>((uint)ReferenceTag.SkewAngle); }
            }

        /// <summary>
        /// Checks the model integrity.
        /// </summary>
        /// <param name="report">The integrity report containing where the object is used.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            base.CheckIntegrity(report);
            if (null == StartReferencePoint)
                report.AddLog(true, this, " : Missing StartReferencePoint.");
            if (null == ReferenceElement)
                report.AddLog(true, this, " : Missing ReferenceElement.");
            if (null == SkewAngle)
                report.AddLog(true, this, " : Missing SkewAngle.");
            }

        /// <summary>
        ///  computes the tangent direction for a <code>LinearEntity2d</code>.
        /// </summary>
        /// <returns>A value of the tangent direction on <code>LinearEntity2d</code>.</returns>
        private double ComputeDirection()
            {
            // The start point chooses where along the alignment the tangent is taken.
            DPoint3d pnt = StartReferencePoint.Coordinates;
            // Base geometry is used rather than the full geometry.
            double dir = ReferenceElement.BaseGeometry.ProjectPointOnPerpendicular(pnt).TangentDirection;
            // The sum is not normalized; a tangent of 6 plus a skew of 1 returns 7 radians.
            return (dir + SkewAngle.Angle);
            }

        /// <summary>
        /// Evaluates the direction
        /// </summary>
        /// <param name="objectSpace">The object space where to store reports.</param>
        /// <param name="changeEvents">The sequence of change events to process.</param>
        /// <param name="info">Information about the dependency chain that has caused this rule to be reevaluated.
        /// If <code>null</code>, the rule has been evaluated for another reason, e.g. to process incoming events
        /// that have nothing to do with the changes to this rule evaluations inputs.</param>
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            // Updates and persists the existing target rather than creating a new one.
            SetDirectionParameter(objectSpace, ComputeDirection());
            return new RuleEvaluationReport(RuleProcessingStatus.Success);
            }
        }

    #endregion
    }
