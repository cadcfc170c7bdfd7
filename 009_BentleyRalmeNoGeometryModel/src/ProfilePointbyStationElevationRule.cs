using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using Bentley.Logging;
using Bentley.ECSystem.Logging;
using Bentley.RalmeNo.LinearGeometry;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Class representing and managing the profile point by station elevation rule.
    /// </summary>
    public class ProfilePointbyStationElevationRule : BasePointEntity2dRule,ISnapMode
    {
        #region Fields
        private ILogger m_logger;
        private OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);
        private enum EntryTags
        {
            Station,
            Elevation,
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
        protected ProfilePointbyStationElevationRule()
        {
        }
        /// <summary>
        /// Should not be called by clients. Used by framework only as part of a strongly-typed
        /// instantiation pattern.
        /// </summary>
        /// <returns>The newly created object.</returns>
        /// <remarks>Clients should use the constructor for a strongly typed object instance.</remarks>
        internal static ProfilePointbyStationElevationRule Create()
        {
            return new ProfilePointbyStationElevationRule();
        }
        /// <summary>
        /// Strongly-typed constructor.
        /// </summary>
        /// <param name="civilModel">The CivilModel object</param>
        /// <param name="distanceAlongEntry">The station DistanceAlongEntry.</param>
        /// <param name="elevationEntry">The elevation SignedDistanceEntry.</param>
        /// <param name="positionType">Position hint used if snapping the profile point.</param>
        /// <param name="targetPoint">Initial position of the profile point.</param>
        /// <param name="holdTarget">Whether the target position should be held as opposed to meeting the corresponding station driving constraints.</param>
        public ProfilePointbyStationElevationRule(CivilModel civilModel, DistanceAlongEntry distanceAlongEntry, SignedDistanceEntry elevationEntry, OptionEntry<SnapPositionType> positionType,
            PointEntity2d targetPoint, bool holdTarget)
            : base(civilModel, targetPoint, holdTarget)
        {
            // No reference entity is registered here, so ReferencePoint and the snap references
            // return whatever GetReferenceEntity yields when nothing is stored under that tag.
            this.AddEntry((uint)EntryTags.Station, distanceAlongEntry);
            this.AddEntry((uint)EntryTags.Elevation, elevationEntry);
            m_positionType = positionType;
            // Evaluated after both entries exist, because ConstructTarget dereferences them.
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
        /// Gets the elevation SignedDistanceEntry.
        /// </summary>
        public SignedDistanceEntry Elevation
        {
            get
            {
                return this.GetEntry((uint)EntryTags.Elevation) as SignedDistanceEntry;
            }
        }
        /// <summary>
        /// Sets the station and elevation values.
        /// </summary>
        public void SetValues(double station, double elevation)
        {
            ((DistanceAlongEntry)this.GetEntry((uint)EntryTags.Station)).Value = station;
            ((SignedDistanceEntry)this.GetEntry((uint)EntryTags.Elevation)).Value = elevation;
        }
        #endregion

        #region Misc

        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger( this.GetType().ToString() );
                }
                return m_logger;
            }
        }

        /// <summary>
        /// The point is the station as X and the elevation as Y directly, with no constraint
        /// intersection. For example, station 1250 and elevation 42.3 give (1250, 42.3).
        /// </summary>
        protected override Bentley.GeometryNET.DPoint3d ConstructTarget()
        {
            return new Bentley.GeometryNET.DPoint3d(Station.Value, Elevation.Value);
        }

        #endregion

        #region Check Integrity
        /// <summary>
        /// Checks if the profile point has sufficient information to be valid.
        /// </summary>
        /// <param name="report">Collects the issues detected by the check.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Check the entries (Station, Elevation)
            base.CheckIntegrity( report );

            // Elevation Entry is required
            if (this.Elevation == null)
            {
                report.AddLog(true, this, " : Missing Elevation.");
            }
            // Station Entry is required
            if (this.Station == null)
            {
                // Each missing entry is logged separately, so both can appear in one report.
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
