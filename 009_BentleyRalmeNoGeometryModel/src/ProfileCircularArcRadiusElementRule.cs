/*
 * Builds a profile circular arc of a given radius that is tangent to a referenced profile element
 * and is chosen against a through point. The constructor stores the through point and the radius
 * as tagged entries. It also registers a constrained point target whose base element is the
 * reference profile; ReferencedElement reads the profile back from that target. ConstructCurve
 * produces geometry only for the arc-of-circle option. It delegates to ConstructCircularArc, which
 * asks the arc constructor for candidate tangent arcs and picks one by how the through point
 * projects onto each.
 */
using System;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
/// <summary>
    /// profile circular arc radius element rule
    /// </summary>
    public class ProfileCircularArcRadiusElementRule : ProfileCurveBaseRule
    {
        /// <summary>
        /// target tags
        /// </summary>
        private enum TargetTag : int { ConstrainedPoint = 10 };

        /// <summary>
        /// entry tags
        /// </summary>
        public enum EntryTag : int { ThruPoint = 1, Radius = 11 };

        /// <summary>
        /// protected constructor
        /// </summary>
        protected ProfileCircularArcRadiusElementRule(){}

        /// <summary>
        /// internal factory function
        /// </summary>
        /// <returns></returns>
        internal new static ProfileCircularArcRadiusElementRule Create() => new ProfileCircularArcRadiusElementRule();

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="civilModel">civil model</param>
        /// <param name="referenceProfile">reference profile</param>
        /// <param name="radius">radius entry</param>
        /// <param name="thruPoint">point entry</param>
        /// <param name="curveGeometry">curve geometry</param>
        /// <param name="startPointIsConstraint">start point as constraint</param>
        /// <param name="factory">point entity factory</param>
        /// <param name="constrainedPointEntity2dFactory">constrained point entity2d factory</param>
        public ProfileCircularArcRadiusElementRule(
            CivilModel civilModel
            , ProfileEntity referenceProfile
            , RadiusEntry radius
            , PointEntry thruPoint
            , OptionEntry<ProfileCurveGeometry> curveGeometry
            , bool startPointIsConstraint
            , IPointEntity2dFactory factory
            , IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory
            )
            : base(civilModel, curveGeometry)
        {
            // Instances made by the protected constructor keep the field's default of true; this
            // constructor overwrites it with the argument.
            m_startPointConstaint = startPointIsConstraint;
            AddEntry((uint)EntryTag.ThruPoint, thruPoint.ShallowCopy());
            AddEntry((uint)EntryTag.Radius, radius.ShallowCopy());

            // Registers the reference profile as a constrained point target under tag 10, with a
            // default DPoint3d. ReferencePoint and ReferencedElement read it back by that tag.
            constrainedPointEntity2dFactory.CreateConstrainedPointEntity2d(
                (int)TargetTag.ConstrainedPoint
                , this
                , referenceProfile
                , new Bentley.GeometryNET.DPoint3d()
                , true
                );

            // Called last, once both entries and the constrained point target have been added.
            ConstructTargets(factory);
        }

        /// <summary>
        /// gets referenced element
        /// </summary>
        public ProfileEntity ReferencedElement
        {
            get
            {
                // Null when the constrained point's base element is not a ProfileEntity.
                return ReferencePoint.BaseElement as ProfileEntity;
            }
        }

        /// <summary>
        /// gets reference point
        /// </summary>
        public ConstrainedPointEntity2d ReferencePoint
        {
            get
            {
                return GetContrainedPoint((int)TargetTag.ConstrainedPoint);
            }
        }

        /// <summary>
        /// gets radius
        /// </summary>
        public RadiusEntry Radius
        {
            get
            {
                return GetEntry((uint)EntryTag.Radius) as RadiusEntry;
            }
        }

        /// <summary>
        /// Backing field for StartPointConstraint; nothing in this class reads it when building the
        /// arc.
        /// </summary>
        private bool m_startPointConstaint = true;
        /// <summary>
        /// gets start point constraint
        /// </summary>
        public bool StartPointConstraint
        {
            get { return m_startPointConstaint; }
            internal set { m_startPointConstaint = value; }
        }

        /// <summary>
        /// gets thru point
        /// </summary>
        public PointEntry ThruPoint
        {
            get
            {
                return GetEntry((uint)EntryTag.ThruPoint) as PointEntry;
            }
        }

        /// <summary>
        /// constructs curve
        /// </summary>
        /// <returns>profile element</returns>
        protected override ProfileElement ConstructCurve()
        {
            // Any other curve geometry option yields null, meaning no curve is built.
            if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
            {
                return ConstructCircularArc();
            }
            return null;
        }

        /// <summary>
        /// constructs circular arc
        /// </summary>
        /// <returns>profile element</returns>
        public ProfileElement ConstructCircularArc()
        {
            // The through point is passed as both point arguments of the tangent-arc constructor.
            ProfileCircularArc[] arcs
                = ProfileCircularArcConstructor.CreateTangentCircularArc(
                    ReferencedElement.BaseGeometry as ProfileElement,
                    ThruPoint.Value,
                    ThruPoint.Value,
                    Radius.Value);
            if (arcs.Length > 0)
            {
                // iSelected defaults to 0, so when every candidate has the point on its extension,
                // the first arc is returned.
                int iSelected = 0;
                int count = 0;
                // NaN marks that no qualifying candidate has been seen yet; the first one that
                // qualifies seeds the running offset.
                double dOffset = double.NaN;

                foreach (ProfileCircularArc arc in arcs)
                {
                    LinearPoint linearPoint = arc.ProjectPointOnPerpendicular(ThruPoint.Value);
                    // Candidates where the through point projects onto the arc's extension are
                    // skipped, but still advance count so the indices stay aligned with arcs.
                    if (!linearPoint.IsOnExtension)
                    {                        
                        if (double.IsNaN(dOffset))
                        {
                            dOffset = linearPoint.Offset;
                        }
                        // Keeps the smallest absolute offset, and >= lets a later arc win a tie.
                        // Example with offsets 0.5, -0.2, and 0.1 on the extension: the first
                        // seeds 0.5 and selects 0, the second (0.2 ≤ 0.5) selects 1, and the third
                        // is skipped, so arcs[1] is returned.
                        if(Math.Abs(dOffset) >= Math.Abs(linearPoint.Offset))
                        {
                            dOffset = linearPoint.Offset;
                            iSelected = count;
                        }
                    }
                    count++;
                }

               return arcs[iSelected];
            }

            // Reached when the constructor returns no candidate arcs.
            return null;
        }

        /// <summary>
        /// performs integrity checks
        /// </summary>
        /// <param name="report">report</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // Runs after the base checks; a missing through point and a missing radius are each
            // logged with their own message.
            if(ThruPoint == null)
                report.AddLog(true, this, " : Missing ThruPoint.");

            if (Radius == null)
                report.AddLog(true, this, " : Missing Radius.");
        }

        /// <summary>
        /// reverses rule
        /// </summary>
        /// <param name="element">element</param>
        public override void ReverseRule(object element)
        {
        }
    }
}
