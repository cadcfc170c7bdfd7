using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Implements a profile curve constrained by 2 points.
    /// </summary>
    public class ProfileCurve2ThroughPointsElementRule : ProfileCurve2ThroughPointsRule
    {
        /// <summary>
        /// Defaults to true so an instance built through the parameterless factory path treats the
        /// thru point as an independent constraint.
        /// </summary>
        private bool m_startPointConstaint = true;

        /// <summary>
        /// Internal constructor to allow factory to accept children classes override private copy.
        /// </summary>
        protected ProfileCurve2ThroughPointsElementRule() { }

        /// <summary>
        /// Internal factory constructor.
        /// </summary>
        internal static ProfileCurve2ThroughPointsElementRule Create()
        {
            return new ProfileCurve2ThroughPointsElementRule();
        }

        /// <summary>
        /// Creates a new profile curve defined by a start point and an end point. This curve lies on a
        /// profile element defined by the 2ThruPoints rule.
        /// </summary>
        /// <param name="civilModel">The parent model.</param>
        /// <param name="referenceProfile">The ProfileEntity owner of this rule.</param>
        /// <param name="truPoint">The start point of the ProfileCurve.</param>
        /// <param name="endPoint">The end point of the ProfileCurve.</param>
        /// <param name="curveGeometry">The geometrical representation of the curve: arc or parabola.</param>
        /// <param name="startPointIsConstraint">Treat the truPoint as an independent constraint (true) or derive the start point from the end point on this or the back profile curve.</param>
        /// <param name="factory">The factory to create appropriate ConstrainedPointEntity2d</param>
        /// <param name="constrainedPointEntity2dFactory">The factory creating the constrained point on the reference profile.</param>
        public ProfileCurve2ThroughPointsElementRule(CivilModel civilModel, ProfileEntity referenceProfile,
            PointEntry truPoint, PointEntry endPoint, OptionEntry<ProfileCurveGeometry> curveGeometry, bool startPointIsConstraint, IPointEntity2dFactory factory, IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, truPoint, endPoint, curveGeometry)
        {
            // Stored before the targets are built, so any target set up in ConstructTargets
            // already sees the chosen start point behaviour.
            m_startPointConstaint = startPointIsConstraint;

            // The constrained point is registered under TargetTag.ConstrainedPoint with an empty
            // point; ReferencePoint and ReferencedElement read it back by that same tag, so it
            // must exist before they are used.
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d((int)TargetTag.ConstrainedPoint, this, referenceProfile, new DPoint3d(), true);

            // Runs after the constrained point is registered so the reference target is part of
            // the constructed target set.
            ConstructTargets(factory);
        }
        /// <summary>
        /// Defines the reference element to define the profile curve.
        /// </summary>
        public ProfileEntity ReferencedElement
        {
            // Returns null when the constrained point's base element is not a ProfileEntity;
            // CheckIntegrity reports that case.
            get { return ReferencePoint?.BaseElement as ProfileEntity; }
        }
        /// <summary>
        /// Defines the constrained point on the reference element.
        /// </summary>
        public ConstrainedPointEntity2d ReferencePoint
        {
            get { return GetContrainedPoint((int)TargetTag.ConstrainedPoint); }
        }

        /// <summary>
        /// Thru point.
        /// </summary>
        public PointEntry ThruPoint
        {
            // The thru point is stored as the base rule's start point, so changing StartPoint also
            // moves the thru point.
            get { return StartPoint; }
        }

        /// <summary>
        /// Start point: true = StartPoint is a constraint, false = StartPoint is updated by this curve.
        /// </summary>
        public bool StartPointConstraint { get => m_startPointConstaint; internal set => m_startPointConstaint = value; }

        /// <summary>
        /// Construct the proper curve type.
        /// </summary>
        protected override ProfileElement ConstructCurve()
        {
            // Arc of circle goes to its own constructor; every other geometry value is built as a
            // parabola.
            if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
                return ConstructCircularArc();

            // The tangent construction can return several candidates; an empty array means no
            // curve fits and null is returned.
            var solutions = ProfileParabolaConstructor.CreateTangentParabolaArrayByThruPoint(ReferencedElement.BaseGeometry as ProfileElement, ThruPoint.Value, EndPoint.Value);
            if (solutions.Length != 0)
            {
                int i = 0;
                int indexSelected = 0;
                // NaN marks that no candidate off the element's extension has been seen yet.
                double offSetMin = double.NaN;
                foreach (var g in solutions)
                {
                    var thruLinearPoint = g.ProjectPointOnPerpendicular(ThruPoint.Value);
                    // Candidates whose thru point only projects onto the extension are skipped; if
                    // all are skipped, index 0 is returned anyway.
                    if (!thruLinearPoint.IsOnExtension)
                    {
                        //Preferred solution if start PI is close. Meeting existing profile element.
                        //Avoid solution forcing restart the vertical definition.
                        if (Double.IsNaN(offSetMin))
                            offSetMin = thruLinearPoint.Offset;

                        // Uses >= so that among equal offsets the later candidate wins. Example:
                        // offsets 0.4 and -0.4 both give 0.4, so the second is chosen.
                        if (Math.Abs(offSetMin) >= Math.Abs(thruLinearPoint.Offset))
                        {
                            offSetMin = thruLinearPoint.Offset;
                            indexSelected = i;
                        }
                    }
                    i++;
                }
                return solutions[indexSelected];
            }
            return null;
        }

        /// <summary>
        /// Construct the proper arc of circle.
        /// </summary>
        public ProfileElement ConstructCircularArc()
        {
            // Same nearest-offset selection as the parabola case, applied to the tangent circular
            // arc candidates.
            var solutions = ProfileCircularArcConstructor.CreateTangentCircularArc(
                                                                                   ReferencedElement.BaseGeometry as ProfileElement,
                                                                                   ThruPoint.Value,
                                                                                    EndPoint.Value);
            if (solutions.Length != 0)
            {
                int i = 0;
                int indexSelected = 0;
                double offSetMin = double.NaN;
                foreach (var g in solutions)
                {
                    var thruLinearPoint = g.ProjectPointOnPerpendicular(ThruPoint.Value);
                    if (!thruLinearPoint.IsOnExtension)
                    {
                        //Preferred solution if start PI is close. Meeting existing profile element.
                        //Avoid solution forcing restart the vertical definition.
                        if (Double.IsNaN(offSetMin))
                            offSetMin = thruLinearPoint.Offset;

                        // Ties go to the later candidate here as well, keeping arc and parabola
                        // selection consistent.
                        if (Math.Abs(offSetMin) >= Math.Abs(thruLinearPoint.Offset))
                        {
                            offSetMin = thruLinearPoint.Offset;
                            indexSelected = i;
                        }
                    }
                    i++;
                }
                return solutions[indexSelected];
            }
            return null;
        }

        /// <summary>
        /// Reverse the scope meaning of the rule. Change system of reference and orientation of the element.
        /// </summary>
        /// <param name="element">The element being reversed.</param>
        public override void ReverseRule(object element)
        {
            // No extra reversal work is done beyond the base rule.
            base.ReverseRule(element);
        }
        /// <summary>
        /// Check if the rule is complete and add detailed message in diagnostic report.
        /// </summary>
        /// <param name="report">The diagnostic report.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // Both checks log as errors; a missing constrained point also makes ReferencedElement
            // null, so both messages can appear together.
            if (ReferencedElement == null)
                report.AddLog(true, this, " : Missing ReferencedElement.");
            if (ReferencePoint == null)
                report.AddLog(true, this, " : Missing ReferencePoint.");

        }

        private enum TargetTag
        {
            /// <summary>
            /// The tag value is the key shared by the constructor and ReferencePoint; changing it
            /// breaks lookup of existing constrained points.
            /// </summary>
            ConstrainedPoint = 10,
        }
    }
}
