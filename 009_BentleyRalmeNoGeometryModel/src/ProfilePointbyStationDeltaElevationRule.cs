using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using Bentley.Logging;
using Bentley.ECSystem.Logging;
using Bentley.RalmeNo.LinearGeometry;
using Helper = Bentley.RalmeNo.Geometry.Helper;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Class representing and managing the profile point by station delta elevation rule.
    /// </summary>
    public class ProfilePointbyStationDeltaElevationRule : BasePointEntity2dRule, ISnapMode
    {
        #region Fields
        private ILogger m_logger;
        private OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);
        private enum EntryTags
        {
            Station,
            DeltaElevation,
        }
        private enum ReferenceTag
        {
            ReferencedPoint
        }
        #endregion

        #region Construction
        /// <summary>
        /// Constructor.
        /// Protected as part of the strongly typed construction pattern.
        /// </summary>
        protected ProfilePointbyStationDeltaElevationRule()
        {
        }
        /// <summary>
        /// Should not be called by clients. Used by framework only as part of a strongly-typed
        /// instantiation pattern.
        /// </summary>
        /// <returns>The newly created object.</returns>
        /// <remarks>Clients should use the constructor for a strongly typed object instance.</remarks>
        internal static ProfilePointbyStationDeltaElevationRule Create()
        {
            return new ProfilePointbyStationDeltaElevationRule();
        }
        /// <summary>
        /// Strongly-typed constructor.
        /// </summary>
        /// <param name="civilModel">The CivilModel object.</param>
        /// <param name="referencePoint">The vertical reference point.</param>
        /// <param name="distanceAlongEntry">The station DistanceAlongEntry.</param>
        /// <param name="deltaElevationEntry">The SignedDistanceEntry representing the vertical distance between the reference point and the profile point.</param>
        /// <param name="positionType">Position hint used if snapping the profile point.</param>
        /// <param name="targetPoint">Initial position of the profile point.</param>
        /// <param name="holdTarget">Whether the target position should be held as opposed to meeting the corresponding station driving constraints.</param>
        public ProfilePointbyStationDeltaElevationRule(CivilModel civilModel, PointEntity2d referencePoint, DistanceAlongEntry distanceAlongEntry, SignedDistanceEntry deltaElevationEntry,
            OptionEntry<SnapPositionType> positionType, PointEntity2d targetPoint, bool holdTarget)
            : base(civilModel, targetPoint, holdTarget)
        {
            // The reference point is mandatory and is the origin for both the station and the
            // elevation difference.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPoint, referencePoint);
            this.AddEntry((uint)EntryTags.Station, distanceAlongEntry);
            this.AddEntry((uint)EntryTags.DeltaElevation, deltaElevationEntry);
            m_positionType = positionType;
            // Runs after all entries are registered, since ConstructTarget reads them.
            UpdateGeometry();
        }
        #endregion

        #region Accessors
        /// <summary>
        /// Gets the reference point.
        /// </summary>
        public PointEntity2d ReferencePoint
        {
            get
            {
                return this.GetReferenceEntity<PointEntity2d>((uint)ReferenceTag.ReferencedPoint);
            }
        }
        /// <summary>
        /// Gets or sets the position type used to snap the point onto the profile.
        /// </summary>
        public OptionEntry<SnapPositionType> PositionTypeOption
        {
            get
            {
                return m_positionType;
            }
            set
            {
                m_positionType = value;
            }
        }
        /// <summary>
        /// Gets the station DistanceAlongEntry.
        /// </summary>
        public DistanceAlongEntry Station
        {
            get
            {
                return this.GetEntry((uint)EntryTags.Station) as DistanceAlongEntry;
            }
        }
        /// <summary>
        /// Gets the signed distance between the reference point and the profile point.
        /// </summary>
        public SignedDistanceEntry DeltaElevation
        {
            get
            {
                return this.GetEntry((uint)EntryTags.DeltaElevation) as SignedDistanceEntry;
            }
        }
        /// <summary>
        /// Sets the station and delta elevation values.
        /// </summary>
        public void SetValues(double station, double deltaElevation)
        {
            ((DistanceAlongEntry)this.GetEntry((uint)EntryTags.Station)).Value = station;
            ((SignedDistanceEntry)this.GetEntry((uint)EntryTags.DeltaElevation)).Value = deltaElevation;
        }
        #endregion

        #region Misc

        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                }
                return m_logger;
            }
        }

        /// <summary>
        /// Evaluates the point constrained as per the reference point, delta elevation and station.
        /// </summary>
        protected override Bentley.GeometryNET.DPoint3d ConstructTarget()
        {
            // Profile Point Coordinates.
            // Builds an X constraint and a vertical offset constraint.
            // The intersection of the two constraits returns the coordinate of the point.
            Bentley.GeometryNET.DPoint3d profileCoordonate = Helper.UndefinedPoint;

            // With an undefined reference point neither constraint can be built, so the undefined
            // point is returned as is.
            if (Helper.IsPointUndefined(this.ReferencePoint.Coordinates))
            {
                return profileCoordonate;
            }
            // X constraint as per the profile frame
            LinearElement XConstraint = ConstraintElementConstructor.X(this.Station.Value, this.ReferencePoint.Coordinates);
            // A line offset vertically from the reference point by DeltaElevation. For example, a
            // reference elevation of 100 and DeltaElevation of -2.5 put it at elevation 97.5.
            LinearElement dyConstraint = ConstraintElementConstructor.dY(this.ReferencePoint.Coordinates, DeltaElevation.Value, 0);
            // find the point
            LinearIntersectionCollection lic = XConstraint.Intersect(dyConstraint);
            // Only the first intersection is used. With no intersection the result stays
            // undefined.
            if (lic.Count > 0)
            {
                // Intersections on the extension of the X constraint are still accepted.
                if (lic.Item(0).PointOn1.IsOnExtension)
                {
                    profileCoordonate = lic.Item(0).PointOn1.PointOnExtension;
                }
                else
                {
                    profileCoordonate = lic.Item(0).PointOn1.Coordinates;
                }
            }
            return profileCoordonate;
        }

        #endregion

        #region Check Integrity
        /// <summary>
        /// Checks if the profile point has sufficient information to be valid.
        /// </summary>
        /// <param name="report">Collects the issues detected by the check.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Check the entries (Station, DeltaElevation)
            base.CheckIntegrity(report);

            // Reference Geometry is required
            if (this.ReferencePoint == null)
            {
                // This wording is logged when the reference point is missing.
                report.AddLog(true, this, " : Missing ReferenceLinearElement.");
            }
            // DeltaElevation Entry is required
            if (this.DeltaElevation == null)
            {
                report.AddLog(true, this, " : Missing DeltaElevation.");
            }
            // Station Entry is required
            if (this.Station == null)
            {
                report.AddLog(true, this, " : Missing Station.");
            }
        }
        #endregion

        #region ISnapMode Members
        SnapPositionType ISnapMode.SnapMode
        {
            // The snap mode is fixed and ignores PositionTypeOption.
            get { return SnapPositionType.CivilAccudraw; }
        }

        GeometricEntity ISnapMode.Reference1
        {
            get { return this.ReferencePoint; }
        }

        GeometricEntity ISnapMode.Reference2
        {
            get { return this.ReferencePoint; }
        }
        #endregion
    }
}
