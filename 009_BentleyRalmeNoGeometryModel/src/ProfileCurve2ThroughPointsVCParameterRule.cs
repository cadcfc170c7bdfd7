using System;
using Bentley.ECSystem.Logging;
using Bentley.Logging;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Creates a profile curve through two chainages with a given vertical curve parameter: the radius of an arc of
    /// circle, or for a parabola the parameter 1 / (2 · coefficient) (the parabola's radius at its vertex). The solution
    /// selection picks the crest or the sag curve.
    /// </summary>
    public class ProfileCurve2ThroughPointsVCParameterRule : ProfileCurve2ThroughPointsRule
    {
        public enum EntryTag : int { VCParameter = 11 };

        private OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection> m_solutionSelection = new OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection>(ProfileCurve2ThroughPointsRule.SolutionSelection.Crest);

        protected ProfileCurve2ThroughPointsVCParameterRule() { }

        internal static ProfileCurve2ThroughPointsVCParameterRule Create() => new ProfileCurve2ThroughPointsVCParameterRule();

        public ProfileCurve2ThroughPointsVCParameterRule(
                CivilModel civilModel
                , PointEntry startPoint
                , PointEntry endPoint
                , VerticalCurveParameterEntry vcParameter
                , OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection> transitionSolution
                , OptionEntry<ProfileCurveGeometry> curveGeometry
                , IPointEntity2dFactory factory
                )
                : base(civilModel, startPoint, endPoint, curveGeometry)
        {
            AddEntry((uint)EntryTag.VCParameter, vcParameter.ShallowCopy());
            if (transitionSolution != null)
                m_solutionSelection = transitionSolution;
            ConstructTargets(factory);
        }

        public VerticalCurveParameterEntry VCParameter => GetEntry((uint)EntryTag.VCParameter) as VerticalCurveParameterEntry;

        public OptionEntry<ProfileCurve2ThroughPointsRule.SolutionSelection> SolutionSelect
        {
            get { return m_solutionSelection; }
            set { m_solutionSelection = value; }
        }

        protected override ProfileElement ConstructCurve()
        {
            DPoint3d start = StartPoint.Value;
            DPoint3d end = EndPoint.Value;
            // The curve runs with increasing X.
            if (end.X < start.X)
            {
                DPoint3d swap = start;
                start = end;
                end = swap;
            }
            double parameter = Math.Abs(VCParameter.Value);
            bool sag = m_solutionSelection != null && m_solutionSelection.Value == SolutionSelection.Sag;

            if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
            {
                // As for the radius rule, a sag is asked for with a negative radius.
                ProfileCircularArc arc = ProfileCircularArcConstructor.CreateCircularArc(start, end, sag ? -parameter : parameter);
                if ((arc == null) || ComparisonHelpers.DistancesNearEqual(0.0, arc.Length))
                    return null;
                return arc;
            }

            double dx = end.X - start.X;
            if (ComparisonHelpers.DistancesNearEqual(0.0, dx) || ComparisonHelpers.DistancesNearEqual(0.0, parameter))
                return null;
            // y = a·(x - h)² + k through both points: a crest opens downwards, a sag upwards.
            double a = (sag ? 1.0 : -1.0) / (2.0 * parameter);
            double h = (start.X + end.X) * 0.5 - (end.Y - start.Y) / (2.0 * a * dx);
            double k = start.Y - a * (start.X - h) * (start.X - h);
            return new ProfileParabola(new DPoint3d(h, k, 0.0), a, start.X - h, end.X - h);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (VCParameter == null)
                report.AddLog(true, this, " : Missing VCParameter.");
        }

        internal class Logger
        {
            public static ILogger Log { get { return s_logger; } }
            private static ILogger s_logger = LoggerManager.CreateLogger("Geometry.Model.ProfileCurve2ThroughPointsVCParameterRule");
        }
    }
}
