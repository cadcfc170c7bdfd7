using Bentley.ECSystem.Logging;
using Bentley.Logging;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// profile circulararc through points radius rule
    /// </summary>
    public class ProfileCircularArcThroughPointsRadiusRule : ProfileCurve2ThroughPointsRule
    {
        /// <summary>
        /// entry tags
        /// </summary>
        public enum EntryTag : int { Radius = 11 };

        /// <summary>
        /// protected constructor
        /// </summary>
        protected ProfileCircularArcThroughPointsRadiusRule() { }

        /// <summary>
        /// internal factory function
        /// </summary>
        /// <returns></returns>
        internal static ProfileCircularArcThroughPointsRadiusRule Create() => new ProfileCircularArcThroughPointsRadiusRule();

        /// <summary>
        /// The default choice is a crest solution; only the second constructor replaces it.
        /// </summary>
        private OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection> m_solutionSelection = new OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>(ProfileCurve2ThroughPointsRule.SolutionSelection.Crest);

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="civilModel">civil model</param>
        /// <param name="startPoint">start point</param>
        /// <param name="endPoint">end point</param>
        /// <param name="radius">radius entry</param>
        /// <param name="curveGeometry">curve geometry</param>
        /// <param name="factory">point entity2d factory</param>
        public ProfileCircularArcThroughPointsRadiusRule(
             CivilModel civilModel
            ,PointEntry startPoint
            , PointEntry endPoint
            , RadiusEntry radius
            , OptionEntry<ProfileCurveGeometry> curveGeometry
            ,IPointEntity2dFactory factory
            )
            : base(civilModel, startPoint, endPoint, curveGeometry)
        {
            // This constructor keeps the crest default for the solution selection.
            AddEntry((uint)EntryTag.Radius, radius.ShallowCopy());
            ConstructTargets(factory);
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="civilModel">civil model</param>
        /// <param name="startPoint">start point</param>
        /// <param name="endPoint">end point</param>
        /// <param name="radius">radius entry</param>
        /// <param name="transitionSolution">transition solution</param>
        /// <param name="curveGeometry">curve geometry</param>
        /// <param name="factory">point entity2d factory</param>
        public ProfileCircularArcThroughPointsRadiusRule(
                CivilModel civilModel
                , PointEntry startPoint
                , PointEntry endPoint
                , RadiusEntry radius
                , OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection> transitionSolution
                , OptionEntry<ProfileCurveGeometry> curveGeometry
                , IPointEntity2dFactory factory
                )
                : base(civilModel, startPoint, endPoint, curveGeometry)
        {
            AddEntry((uint)EntryTag.Radius, radius.ShallowCopy());
            // The option entry is stored as passed, not copied, so later changes by the caller are
            // seen by this rule.
            m_solutionSelection = transitionSolution;
            ConstructTargets(factory);
        }

        /// <summary>
        /// gets radius
        /// </summary>
        public RadiusEntry Radius => GetEntry((uint)EntryTag.Radius) as RadiusEntry;

        /// <summary>
        /// gets solution select
        /// </summary>
        public OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection> SolutionSelect
        {
            get
            {
                return m_solutionSelection;
            }
            set
            {
                m_solutionSelection = value;
            }
        }

        /// <summary>
        /// constructs curve
        /// </summary>
        /// <returns></returns>
        protected override ProfileElement ConstructCurve()
        {
            // Non-arc geometry options produce no curve.
            if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
            {
                return ConstructCircularArc(m_solutionSelection.Value);
            }
            return null;
        }

        /// <summary>
        /// constructs circular arc
        /// </summary>
        /// <param name="solutionSelection">solution selection</param>
        /// <returns></returns>
        public ProfileElement ConstructCircularArc(SolutionSelection solutionSelection)
        {
            Bentley.GeometryNET.DPoint3d eStart = StartPoint.Value;
            Bentley.GeometryNET.DPoint3d eEnd = EndPoint.Value;
            double radius = Radius.Value;

            // A sag is requested by negating the radius; for example a radius of 500 becomes -500
            // for a sag.
            if (solutionSelection == SolutionSelection.Sag)
                radius = -radius;

            ProfileCircularArc arc = null;
            //If the start point is right of the end point, swap the points
            if (eStart.X < eEnd.X)
                arc = ProfileCircularArcConstructor.CreateCircularArc(eStart, eEnd, radius);
            else
                arc = ProfileCircularArcConstructor.CreateCircularArc(eEnd, eStart, radius);

            // A missing or zero-length arc is reported as no curve, for example when the two
            // points coincide.
            if ((arc == null) || ComparisonHelpers.DistancesNearEqual(0.0, arc.Length))
                return null;

            return arc;
        }

        /// <summary>
        /// reverses rule
        /// </summary>
        /// <param name="element">element</param>
        public override void ReverseRule(object element) 
        { 
            base.ReverseRule(element);
        }

        /// <summary>
        /// performs integrity checks
        /// </summary>
        /// <param name="report">report</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if(Radius == null)
                report.AddLog(true, this, " : Missing Radius.");
        }

        /// <summary>
        /// The logger is created once per type, when the static field is first initialized.
        /// </summary>
        internal class Logger
        {
            public static ILogger Log { get { return s_logger; } }
            private static ILogger s_logger = LoggerManager.CreateLogger("Geometry.Model.ProfileCircularArcThroughPointsRadiusRule");
        }
    }
}
