/*
 * Builds a vertical curve that is tangent to one reference profile element, passes near a through
 * point and takes its size from a vertical curve parameter. The constructor stores the start-point
 * flag, adds the through-point entry and the parameter entry, registers the reference element as a
 * constrained point and then constructs the targets. ConstructCurve builds a circular arc for
 * ArcOfCircle and a parabola otherwise. Each builder keeps, among the candidate solutions, the one
 * whose perpendicular projection of the through point has the smallest absolute offset while not
 * on an extension.
 */
using System;
using Bentley.GeometryNET;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule defining parabola curve from a vertical curve parameter and a ThruPoint with 1 input element reference
    /// </summary>
    /// <remarks>
    /// This geometric construction uses <see cref="Bentley.RalmeNo.LinearGeometry.ProfileParabolaConstructor"/> class.
    /// </remarks>
    public class ProfileCurveVCParameterElementRule : ProfileCurveBaseRule
    {
        /// <summary>
        /// The start-point flag defaults to true for instances built without the full constructor.
        /// Nothing shown in this file reads it apart from its property.
        /// </summary>
        private bool m_startPointConstaint = true;

        /// <summary> 
        /// Tags uniquely identifying entries of a ProfileCurveVCParameterElementRule geometric rule.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1717:OnlyFlagsEnumsShouldHavePluralNames")]
        public enum EntryTag
        {
            /// <see cref="ProfileCurveVCParameterElementRule.ThruPoint"/>
            ThruPoint = 1,
            /// <see cref="ProfileCurveVCParameterElementRule.VCParameter"/>
            VCParameter = 11
        }

        /// <summary>
        /// The constrained point's tag of 10 is kept separate from the entry tags 1 and 11, and
        /// ReferencePoint looks the point up by that value.
        /// </summary>
        private enum TargetTag
        {
            ConstrainedPoint = 10
        }

        /// <summary>
        /// Creates CurveThroughPoint rule not yet attached to a model.
        /// </summary>
        protected ProfileCurveVCParameterElementRule() { }

        internal static ProfileCurveVCParameterElementRule Create()
        {
            return new ProfileCurveVCParameterElementRule();
        }
        /// <summary>
        /// Initializing a new instance of the ProfileCurveVCParameterElementRule Class.
        /// </summary>
        public ProfileCurveVCParameterElementRule(
            CivilModel civilModel,
            ProfileEntity referenceProfile,
            VerticalCurveParameterEntry vcParameter,
            PointEntry thruPoint,
            OptionEntry<ProfileCurveGeometry> curveGeometry,
            bool startPointIsConstraint,
            IPointEntity2dFactory factory,
            IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory)
            : base(civilModel, curveGeometry)
        {
            // The flag is stored before any entries or targets are created.
            m_startPointConstaint = startPointIsConstraint;

            // Shallow copies are stored, so the rule holds its own entry objects and not the
            // caller's.
            AddEntry((uint)EntryTag.ThruPoint, thruPoint.ShallowCopy());
            AddEntry((uint)EntryTag.VCParameter, vcParameter.ShallowCopy());

            // The reference profile is registered as a constrained point, and ReferencedElement
            // later reaches the profile through that point's BaseElement.
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d(
                (int)TargetTag.ConstrainedPoint, this, referenceProfile,
                new DPoint3d(), true);

            // Targets are constructed last, because ConstructCurve reads both entries and the
            // constrained point.
            ConstructTargets(factory);
        }

        /// <summary>
        /// Read only property of the reference profile entity.
        /// </summary>
        public ProfileEntity ReferencedElement
        {
            // Returns null if the constrained point's base element is not a ProfileEntity.
            get { return ReferencePoint.BaseElement as ProfileEntity; }
        }

        /// <summary>
        /// Read only property of the reference profile point entity.
        /// </summary>
        public ConstrainedPointEntity2d ReferencePoint
        {
            get { return GetContrainedPoint((int)TargetTag.ConstrainedPoint); }
        }

        /// <summary>
        /// The Vertical Curve Parameter entry
        /// </summary>
        public VerticalCurveParameterEntry VCParameter { get { return (VerticalCurveParameterEntry)GetEntry((uint)EntryTag.VCParameter); } }

        /// <summary>
        /// Flag telling whether the start point is the constraint.
        /// </summary>
        public bool StartPointConstraint { get { return m_startPointConstaint; } internal set { m_startPointConstaint = value; } }

        /// <summary>
        /// The ThruPoint entry
        /// </summary>
        public PointEntry ThruPoint { get { return (PointEntry)GetEntry((uint)EntryTag.ThruPoint); } }

        /// <inheritdoc />
        protected override ProfileElement ConstructCurve()
        {
            // The arc path and the parabola path use the same selection loop.
            if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
                return ConstructCircularArc();

            // The parameter value is passed in two argument positions of the constructor call.
            ProfileParabola[] constructions = ProfileParabolaConstructor.CreateTangentParabola(ReferencedElement.BaseGeometry as ProfileElement, ThruPoint.Value, VCParameter.Value, VCParameter.Value);
            if (constructions.Length != 0)
            {
                // Selection example: candidate offsets of −3 (on extension), 2 and −2 skip the
                // first candidate, start at 2 with index 1, and then take index 2, because |2| ≥
                // |−2|.
                int j = 0;
                int bestIndex = 0;
                double minOffset = double.NaN;
                foreach (var c in constructions)
                {
                    LinearPoint lp = c.ProjectPointOnPerpendicular(ThruPoint.Value);
                    if (!lp.IsOnExtension)
                    {
                        if (double.IsNaN(minOffset))
                            minOffset = lp.Offset;

                        // With >=, a later candidate with an equal absolute offset replaces an
                        // earlier one.
                        if (Math.Abs(minOffset) >= Math.Abs(lp.Offset))
                        {
                            minOffset = lp.Offset;
                            bestIndex = j;
                        }
                    }
                    ++j;
                }
                // If every candidate projects onto an extension, bestIndex is never moved and the
                // first candidate is returned.
                return constructions[bestIndex];
            }
            return null;
        }
        /// <inheritdoc />
        public new ProfileElement ConstructCircularArc()
        {
            // The through point is passed in two argument positions here, and the parameter
            // supplies the size.
            ProfileCircularArc[] constructions = ProfileCircularArcConstructor.CreateTangentCircularArc(ReferencedElement.BaseGeometry as ProfileElement, ThruPoint.Value, ThruPoint.Value, VCParameter.Value);
            if (constructions.Length != 0)
            {
                int j = 0;
                int bestIndex = 0;
                double minOffset = double.NaN;
                foreach (var c in constructions)
                {
                    // Each candidate is judged by the offset of the through point from the arc,
                    // counting only projections that land on the arc and not on its extension.
                    LinearPoint lp = c.ProjectPointOnPerpendicular(ThruPoint.Value);
                    if (!lp.IsOnExtension)
                    {
                        if (double.IsNaN(minOffset))
                            minOffset = lp.Offset;

                        if (Math.Abs(minOffset) >= Math.Abs(lp.Offset))
                        {
                            minOffset = lp.Offset;
                            bestIndex = j;
                        }
                    }
                    ++j;
                }
                return constructions[bestIndex];
            }
            // Null means the arc constructor produced no candidates.
            return null;
        }

        /// <inheritdoc />
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Each missing entry is logged separately, so a rule lacking both entries reports two
            // errors.
            base.CheckIntegrity(report);

            if (ThruPoint == null)
                report.AddLog(true, this, " : Missing ThruPoint.");

            if (VCParameter == null)
                report.AddLog(true, this, " : Missing VCParameter.");
        }
        /// <inheritdoc />
        public override void ReverseRule(object element)
        {
        }
    }
}
