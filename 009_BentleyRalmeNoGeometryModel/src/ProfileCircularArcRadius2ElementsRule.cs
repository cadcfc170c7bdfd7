using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.ECSystem.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// ProfileCircularArcRadius2ElementsRule class defines rule to circular arc radius between two elements.
    /// </summary>
    public class ProfileCircularArcRadius2ElementsRule : ProfileCurve2ElementsRule
    {
        /// <summary>
        /// entry tag for radius
        /// </summary>
        public enum EntryTag : int { Radius = 1 };

        /// <summary>
        /// protected constructor to create instance
        /// </summary>
        protected ProfileCircularArcRadius2ElementsRule() { }

        /// <summary>
        /// internal factory function
        /// </summary>
        /// <returns></returns>
        internal static ProfileCircularArcRadius2ElementsRule Create() => new ProfileCircularArcRadius2ElementsRule();

        /// <summary>
        /// constructor to create instance
        /// </summary>
        /// <param name="civilModel">civil model</param>
        /// <param name="backProfile">back profile</param>
        /// <param name="aheadProfile">ahead profile</param>
        /// <param name="radius">radius</param>
        /// <param name="curveGeometry">curve geometry</param>
        /// <param name="factory">factory</param>
        /// <param name="constrainedPointFactory">constrained point factory</param>
        public ProfileCircularArcRadius2ElementsRule(CivilModel civilModel, ProfileEntity backProfile,
                                                     ProfileEntity aheadProfile,
                                                     RadiusEntry radius, OptionEntry<ProfileCurveGeometry> curveGeometry,
                                                     IPointEntity2dFactory factory,
                                                     IConstrainedPointEntity2dFactory constrainedPointFactory)
            : base(civilModel, backProfile, aheadProfile, curveGeometry, constrainedPointFactory)
        {
            // The radius entry is shallow-copied so the rule does not hold the caller's entry
            // object; it must be added before ConstructTargets, which builds the curve from it.
            AddEntry((uint)EntryTag.Radius, radius.ShallowCopy());
            ConstructTargets(factory);
        }

        /// <summary>
        /// gets radius
        /// </summary>
        public RadiusEntry Radius => GetEntry((uint)EntryTag.Radius) as RadiusEntry;

        /// <summary>
        /// constructs curve
        /// </summary>
        /// <returns></returns>
        protected override ProfileElement ConstructCurve()
        {
            // Only arc-of-circle geometry is built here; any other geometry option yields no
            // curve.
            if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
            {
                // The constructor may return several tangent arcs; this rule always takes the
                // first and ignores the rest.
                ProfileCircularArc[] arcs =
                    ProfileCircularArcConstructor.CreateTangentCircularArcTwoElementsByRadius(BackElement.BaseGeometry as ProfileElement, AheadElement.BaseGeometry as ProfileElement, Radius.Value);
                if (arcs.Length > 0)
                {
                    return arcs[0];
                }
            }
            // A null curve is returned both for a non-arc geometry and when no tangent arc of this
            // radius fits the two elements.
            return null;
        }

        /// <summary>
        /// reverses rule
        /// </summary>
        /// <param name="element">element</param>
        public override void ReverseRule(object element)
        {
        }

        /// <summary>
        /// performs integrity checks
        /// </summary>
        /// <param name="report">report</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // A missing radius is logged rather than thrown, so the rule can still be reported on.
            if (Radius == null)
                report.AddLog(true, this, " : Missing Radius.");
        }
    }
}
