using Bentley.GeometryNET;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Geomtric rule that defines a profile curve through a start and end point passing through the end point with the given slope
    /// </summary>
    /// <remarks>
    /// This geometric construction uses <see cref="Bentley.RalmeNo.LinearGeometry.ProfileParabolaConstructor"/> class.
    /// </remarks>
    public class ProfileCurve2ThroughPointsEndSlopeRule : ProfileCurve2ThroughPointsRule
    {
        /// <summary>
        /// Tags uniquely identifying entries of a ProfileCurve2ThroughPointsEndSlopeRule geometric rule.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1717:OnlyFlagsEnumsShouldHavePluralNames")]
        public enum EntryTag
        {
            /// <see cref="ProfileCurve2ThroughPointsEndSlopeRule.Slope"/>
            Slope = 11
        }

        /// <summary>
        /// Creates CurveThroughPoint rule not yet attached to a model.
        /// </summary>
        protected ProfileCurve2ThroughPointsEndSlopeRule() { }

        internal static ProfileCurve2ThroughPointsEndSlopeRule Create()
        {
            return new ProfileCurve2ThroughPointsEndSlopeRule();
        }

        /// <summary>
        /// Initializing a new instance of the ProfileCurve2ThroughPointsEndSlopeRule Class.
        /// </summary>
        public ProfileCurve2ThroughPointsEndSlopeRule(
            CivilModel civilModel,
            PointEntry startPoint,
            PointEntry endPoint,
            SlopeEntry slopeEntry,
            OptionEntry<ProfileCurveGeometry> curveGeometry,
            IPointEntity2dFactory factory)
            : base(civilModel, startPoint, endPoint, curveGeometry)
        {
            // The slope is stored before ConstructTargets runs, because ConstructCurve reads Slope
            // during construction.
            AddEntry((uint)EntryTag.Slope, slopeEntry.ShallowCopy());

            // Targets are built only after all entries are present. The base constructor adds the
            // points and the geometry option first.
            ConstructTargets(factory);
        }

        /// <summary>
        /// The Slope entry
        /// </summary>
        public SlopeEntry Slope { get { return (SlopeEntry)GetEntry((uint)EntryTag.Slope); } }

        /// <inheritdoc />
        protected override ProfileElement ConstructCurve()
        {
            if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
                return ConstructCircularArc();

            // The tangent is a line through the end point with the given slope and length 10000.0.
            // The first returned parabola is used, and null is returned when the constructor
            // yields null or an empty array.
            var endPoint = EndPoint.Value;
            var targetConstructions = ProfileParabolaConstructor.CreateTangentParabolaArrayByThruPoint(
                            new ProfileLine(endPoint, Slope.Value, 10000.0),
                            endPoint,
                            StartPoint.Value);
            if (targetConstructions != null && targetConstructions.Length != 0)
                return targetConstructions[0];

            return null;
        }
        /// <inheritdoc />
        public new ProfileElement ConstructCircularArc()
        {
            // Uses the same 10000.0 tangent line through the end point as the parabola case. The
            // first arc is taken, or null when there is none.
            var endPoint = EndPoint.Value;
            var constructions = ProfileCircularArcConstructor.CreateTangentCircularArc(
                            new ProfileLine(endPoint, Slope.Value, 10000.0),
                            endPoint,
                            StartPoint.Value);

            if (constructions != null && constructions.Length != 0)
                return constructions[0];

            return null;
        }


        /// <inheritdoc />
        public override void ReverseRule(object element)
        {
            Slope.Value = -Slope.Value;
            base.ReverseRule(element);
        }

        /// <inheritdoc />
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // The base checks run first, so a missing slope is logged after any point or geometry
            // errors.
            base.CheckIntegrity(report);

            if (Slope == null)
                report.AddLog(true, this, " : Missing Slope.");
        }

        internal class Logger
        {
            private static Bentley.Logging.ILogger s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("Geometry.Model.ProfileCurve2ThroughPointsEndSlopeRule");
            public static Bentley.Logging.ILogger Log { get { return Logger.s_logger; } }
        }
    }
}
