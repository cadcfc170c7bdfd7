using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using Bentley.Logging;
using System;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule to create a ProfileCurve through two chainages and a slope at the start chainage
    /// </summary>
    public class ProfileCurve2ThroughPointsStartSlopeRule : ProfileCurve2ThroughPointsRule
    {
        #region EntryTag

        /// <summary>
        /// Reference table of the port entries of a ProfileCurve2ThroughPointsStartSlopeRule instance.
        /// </summary>
        public new enum EntryTag
        {
            /// <summary>
            /// An entry of type <see cref="SlopeEntry"/> indicates a slope used in creating the ProfileCurve.
            /// </summary>
            Slope = 11,
        }

        #endregion //EntryTag

        #region Done

        #region Not for the public - used via file format

        /// <summary>
        /// Parameterless constructor for the file-format reader; the slope entry is absent until
        /// loading.
        /// </summary>
        protected internal ProfileCurve2ThroughPointsStartSlopeRule()
        {
        }

        internal static ProfileCurve2ThroughPointsStartSlopeRule Create()
        {
            return new ProfileCurve2ThroughPointsStartSlopeRule();
        }

        #endregion //Not for the public - used via file format

        #region Constructors

        /// <summary>
        /// Constructs a <see cref="ProfileCurve2ThroughPointsStartSlopeRule"/> with a fully specified topology.
        /// </summary>
        /// <param name="civilModel">Containing Civil DataModel</param>
        /// <param name="startPoint"><see cref="PointEntry"/> for the start profile station</param>
        /// <param name="endPoint"><see cref="PointEntry"/> for the end profile station</param>
        /// <param name="slopeEntry"><see cref="SlopeEntry"/> for the start of the curve</param>
        /// <param name="curveGeometry">A reference to a <see cref="ProfileCurveGeometry"/> value that is obtained upon successful creation of the line with this <see cref="ProfileCurveBaseRule"/>.</param>
        /// <param name="factory">Reference to a <see cref="IPointEntity2dFactory"/> that is used to construct the targets.</param>
        public ProfileCurve2ThroughPointsStartSlopeRule(CivilModel civilModel, PointEntry startPoint, PointEntry endPoint, SlopeEntry slopeEntry, OptionEntry<ProfileCurveGeometry> curveGeometry, IPointEntity2dFactory factory)
            : base(civilModel, startPoint, endPoint, curveGeometry)
        {
            // Initialize the entry list
            AddEntry((uint)EntryTag.Slope, slopeEntry.ShallowCopy());

            // Targets are constructed only after the slope entry is added, since ConstructCurve
            // reads it.
            ConstructTargets(factory);
        }

        #endregion //End Constructors

        #region Public Properties

        public SlopeEntry Slope
        {
            get 
            {
                return (SlopeEntry)GetEntry((uint)EntryTag.Slope); 
            }
        }

        #endregion //End Public Properties

        #region Internal methods

        /// <summary>
        /// Builds a curve that starts at the start station with the given slope and passes through
        /// the end station. The arc path picks a matching solution; the parabola path takes the
        /// first candidate.
        /// </summary>
        protected override ProfileElement ConstructCurve()
        {
            if (CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle)
            

                return ConstructCircularArc();

            else
            {
                DPoint3d cornerPt = StartPoint.Value; // profile line corner point
                // The 10000-long tangent line only supplies the starting direction; the curve
                // itself is fitted from the corner point to the end point.
                ProfileParabola [] possibleParabolas = ProfileParabolaConstructor.CreateTangentParabolaArrayByThruPoint(new ProfileLine(cornerPt, Slope.Value, 10000), cornerPt, EndPoint.Value);

                // This function will return one or two parabolas; the first one is used.
                if (possibleParabolas != null && possibleParabolas.Length > 0)
                    return possibleParabolas[0];
            }


            return null;
        }

        /// <summary>
        /// Returns the first candidate arc whose start slope is within 0.001 of the requested
        /// slope, or null if none matches or none exists.
        /// </summary>
        public ProfileElement ConstructCircularArc()
        {
            DPoint3d cornerPt = StartPoint.Value; // profile line corner point
            ProfileCircularArc [] possibleArcs =
                ProfileCircularArcConstructor.CreateTangentCircularArc(new ProfileLine(cornerPt, Slope.Value, 10000), cornerPt, EndPoint.Value);

            if (possibleArcs == null || possibleArcs.Length == 0)
                return null;

            for (int i = 0; i < possibleArcs.Length; i++)
            {
                // The other candidate arcs run tangent in the opposite direction; this tolerance
                // rejects them. Example: a requested slope of 0.02 accepts 0.0205 and rejects
                // -0.02.
                if (Math.Abs(possibleArcs[i].StartSlope - Slope.Value) < 0.001)
                    return possibleArcs[i];
            }

            return null;
        }

        /// <summary>
        /// The base reversal mirrors the stations, and the slope is negated with them, as the
        /// grade along the mirrored stations has the other sign.
        /// </summary>
        public override void ReverseRule(object element)
        {
            Slope.Value = -Slope.Value;
            base.ReverseRule(element);
        }

        #endregion

        #region CifElement overrides

        /// <summary>
        /// A missing slope is logged in addition to the base checks on the start and end stations.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (Slope == null)
            {
                report.AddLog(true, this, " : Missing Slope.");
            }
        }

        #endregion //End CifElement overrides

        #endregion
        #region Logger
        internal class Logger
        {
            public static ILogger Log { get { return s_logger; } }
            private static ILogger s_logger = LoggerManager.CreateLogger("Geometry.Model.ProfileCurve2ThroughPointsStartSlopeRule");
        }
        #endregion
    }
}
