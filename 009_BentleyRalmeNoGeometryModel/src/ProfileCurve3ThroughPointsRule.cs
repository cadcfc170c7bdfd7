using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Rule to create a ProfileCurve through two chainages and a thru point
    /// </summary>
    public class ProfileCurve3ThroughPointsRule : ProfileCurve2ThroughPointsRule
    {
        #region EntryTag

        /// <summary>
        /// Reference table of the port entries of a ProfileCurve3ThroughPointsRule instance.
        /// </summary>
        public new enum EntryTag
        {
            /// <summary>
            /// An entry of type <see cref="PointEntry"/> indicates the thru point for the created profile curve.
            /// </summary>
            ThruPoint = 11,
        }

        #endregion //EntryTag

        #region Done

        #region Not for the public - used via file format

        /// <summary>
        /// Parameterless constructor for the file-format reader; the thru point is absent until the
        /// reader loads it.
        /// </summary>
        protected ProfileCurve3ThroughPointsRule()
        {
        }

        internal static ProfileCurve3ThroughPointsRule Create()
        {
            return new ProfileCurve3ThroughPointsRule();
        }

        #endregion //Not for the public - used via file format

        #region Constructors

        /// <summary>
        /// Constructs a <see cref="ProfileCurve3ThroughPointsRule"/> with a fully specified topology.
        /// </summary>
        /// <param name="civilModel">Containing Civil DataModel</param>
        /// <param name="startPoint"><see cref="PointEntry"/> for the start profile station</param>
        /// <param name="endPoint"><see cref="PointEntry"/> for the end profile station</param>
        /// <param name="truPoint"><see cref="PointEntry"/> for the tru point on the profile</param>
        /// <param name="curveGeometry">A reference to a <see cref="ProfileCurveGeometry"/> value that is obtained upon successful creation of the line with this <see cref="ProfileCurve3ThroughPointsRule"/>.</param>
        /// <param name="factory">Reference to a <see cref="IPointEntity2dFactory"/> that is used to construct the targets.</param>
        public ProfileCurve3ThroughPointsRule(CivilModel civilModel, PointEntry startPoint, PointEntry endPoint, PointEntry truPoint, OptionEntry<ProfileCurveGeometry> curveGeometry, IPointEntity2dFactory factory)
            : base(civilModel, startPoint, endPoint, curveGeometry)
        {
            // Initialize the entry list
            AddEntry((uint)EntryTag.ThruPoint, truPoint.ShallowCopy());

            // Targets are constructed only after the thru point is added, since ConstructCurve
            // reads it.
            ConstructTargets(factory);
        }

        #endregion //End Constructors

        #region Public Properties

        public PointEntry ThruPoint
        {
            get 
            {
                return (PointEntry)GetEntry((uint)EntryTag.ThruPoint); 
            }
        }

        #endregion //End Public Properties

        #region Internal methods

        /// <summary>
        /// Builds a parabola or a circular arc through the start, end and thru points. The two
        /// stations are ordered by X so the constructors always receive the smaller X first; equal
        /// X takes the second branch.
        /// </summary>
        protected override ProfileElement ConstructCurve()
        {
            bool bCreateArc = CurveGeometry.Value == ProfileCurveGeometry.ArcOfCircle;

            DPoint3d cornerPt = StartPoint.Value; // profile line corner point
            DPoint3d nextPt = EndPoint.Value;
            DPoint3d thruPt = ThruPoint.Value;

            if (cornerPt.X < nextPt.X)
            {
                if (!bCreateArc)
                    return ProfileParabolaConstructor.createParabolaByEndPtsAndThruPoint(cornerPt, nextPt, thruPt);
                else
                    return ProfileCircularArc.CreateByStartPointEndPointThruPoint(cornerPt, nextPt, thruPt);
            }
            else
            {
                if (!bCreateArc)
                    return ProfileParabolaConstructor.createParabolaByEndPtsAndThruPoint(nextPt, cornerPt, thruPt);
                else
                    return ProfileCircularArc.CreateByStartPointEndPointThruPoint(nextPt, cornerPt, thruPt);
            }
        }

        /// <summary>
        /// Mirrors the thru point's X about the element length before the base class mirrors the
        /// stations. Example: length 500 and X 120 give 380; Y is kept.
        /// </summary>
        public override void ReverseRule(object element)
        {
            double length = GetPlanElementLength(element as ProfileEntity);
            DPoint3d thruPoint = ThruPoint.PointElement.Coordinates;

            ThruPoint.PointElement.Coordinates = new DPoint3d(length - thruPoint.X, thruPoint.Y);

            base.ReverseRule(element);
        }

        #endregion

        #region CifElement overrides

        /// <summary>
        /// A missing thru point is logged in addition to the base checks on the start and end
        /// stations.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (ThruPoint == null)
            {
                report.AddLog(true, this, " : Missing TruPoint.");
            }
        }

        #endregion //End CifElement overrides

        #endregion

        #region Logger
        internal class Logger
        {
            public static ILogger Log { get { return s_logger; } }
            private static ILogger s_logger = LoggerManager.CreateLogger("Geometry.Model.ProfileCurve3ThroughPointsRule");
        }
        #endregion
    }
}
