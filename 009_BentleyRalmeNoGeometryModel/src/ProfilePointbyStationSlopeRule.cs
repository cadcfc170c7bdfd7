using System;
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
    /// Class representing and managing the profile point by station slope rule.
    /// </summary>
    public class ProfilePointbyStationSlopeRule : BasePointEntity2dRule, ISnapMode
    {
        #region Fields
        private ILogger m_logger;
        private OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);
        private enum EntryTags
        {
            Station,
            Slope,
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
        protected ProfilePointbyStationSlopeRule()
        {
        }
        /// <summary>
        /// Should not be called by clients. Used by framework only as part of a strongly-typed
        /// instantiation pattern.
        /// </summary>
        /// <returns>The newly created object.</returns>
        /// <remarks>Clients should use the constructor for a strongly typed object instance.</remarks>
        internal static ProfilePointbyStationSlopeRule Create()
        {
            return new ProfilePointbyStationSlopeRule();
        }
        /// <summary>
        /// Strongly-typed constructor.
        /// </summary>
        /// <param name="civilModel">The CivilModel object that owns this rule.</param>
        /// <param name="referencePoint">The reference point. It must support CivilAccudraw and have a flat/no direction.</param>
        /// <param name="distanceAlongEntry">The station DistanceAlongEntry.</param>
        /// <param name="slopeEntry">The SlopeEntry.</param>
        /// <param name="positionType">Position hint used if snapping the profile point.</param>
        /// <param name="targetPoint">Initial position of the profile point.</param>
        /// <param name="holdTarget">Whether the target position should be held as opposed to meeting the corresponding station driving constraints.</param>
        public ProfilePointbyStationSlopeRule(CivilModel civilModel, PointEntity2d referencePoint, DistanceAlongEntry distanceAlongEntry, SlopeEntry slopeEntry,
            OptionEntry<SnapPositionType> positionType,PointEntity2d targetPoint, bool holdTarget)
            : base(civilModel, targetPoint, holdTarget)
        {
            // The reference point is mandatory and anchors both the station constraint and the
            // slope ray.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedPoint, referencePoint);
            this.AddEntry((uint)EntryTags.Station, distanceAlongEntry);
            this.AddEntry((uint)EntryTags.Slope, slopeEntry);
            m_positionType = positionType;
            // Evaluated after the reference and entries are added, because ConstructTarget reads
            // them.
            UpdateGeometry();
        }
        #endregion

        #region Accessors
        /// <summary>
        /// Gets the referenced point.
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
        /// Gets the SlopeEntry.
        /// </summary>
        public SlopeEntry Slope
        {
            get
            {
                return this.GetEntry((uint)EntryTags.Slope) as SlopeEntry;
            }
        }
        /// <summary>
        /// Sets the station and slope values.
        /// </summary>
        public void SetValues(double station, double slope)
        {
            ((DistanceAlongEntry)this.GetEntry((uint)EntryTags.Station)).Value = station;
            ((SlopeEntry)this.GetEntry((uint)EntryTags.Slope)).Value = slope;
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
        /// Evaluates the point constrained as per the referenced point, slope and station.
        /// </summary>
        protected override Bentley.GeometryNET.DPoint3d ConstructTarget()
        {
            // Profile Point Coordinates.
            // Builds an X constraint and a direction constraint from the slope.
            // The intersection of the two constraits returns the coordinate of the point.
            Bentley.GeometryNET.DPoint3d profileCoordonate = Helper.UndefinedPoint;

            // A slope of zero keeps this zero angle, the same as Atan(0), a horizontal line.
            // Any other slope uses its arctangent: a slope of 0.5 gives Atan(0.5), about
            // 0.4636 radians.
            double azimuth = 0.0;

            double slope = this.Slope.Value;
            if (slope != 0)
            {
                azimuth = Math.Atan(slope);
            }
            // X constraint as per the profile frame
            LinearElement XConstraint = ConstraintElementConstructor.X(this.Station.Value, this.ReferencePoint.Coordinates);
            // A line through the reference point at the angle computed above, intersected with the
            // station line.
            LinearElement AzimuthConstraint = ConstraintElementConstructor.Direction(this.ReferencePoint.Coordinates, azimuth);
            // find the point
            LinearIntersectionCollection lic = XConstraint.Intersect(AzimuthConstraint);
            // The point stays undefined when the two lines do not meet. Only the first hit is
            // kept.
            if (lic.Count > 0)
            {
                // A hit past the end of the X constraint is still taken, from its extension.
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
            // Check the entries (Station, Slope)
            base.CheckIntegrity(report);

            // Reference Geometry is required
            if (this.ReferencePoint == null)
            {
                report.AddLog(true, this, " : Missing ReferencePoint.");
            }
            // Slope Entry is required
            if (this.Slope == null)
            {
                report.AddLog(true, this, " : Missing Slope.");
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
            // The same snap mode is reported regardless of PositionTypeOption.
            get { return SnapPositionType.CivilAccudraw; }
        }

        GeometricEntity ISnapMode.Reference1
        {
            // Both snap references are the single reference point.
            get { return this.ReferencePoint; }
        }

        GeometricEntity ISnapMode.Reference2
        {
            get { return this.ReferencePoint; }
        }
        #endregion
    }
}
