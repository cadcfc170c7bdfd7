using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using Bentley.Logging;
using Bentley.ECSystem.Logging;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;

using Entity = Bentley.RalmeNo.Model.Entity;
using Helper = Bentley.RalmeNo.Geometry.Helper;



namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Class representing and managing the profile point by station profile offset rule.
    /// </summary>
    public class ProfilePointbyStationProfileOffsetRule : BasePointEntity2dRule, ISnapMode
    {
        #region Fields
        private ILogger m_logger;
        private OptionEntry<SnapPositionType> m_positionType = new OptionEntry<SnapPositionType>(SnapPositionType.None);
        private enum EntryTags
        {
            Station,
            ProfileOffset
        }
        private enum ReferenceTag
        {
            ReferencedElement
        }
        #endregion

        #region Construction
        /// <summary>
        /// Constructor.
        /// Protected as part of the strongly typed construction pattern.
        /// </summary>
        protected ProfilePointbyStationProfileOffsetRule()
        {
        }
        /// <summary>
        /// Should not be called by clients. Used by framework only as part of a strongly-typed
        /// instantiation pattern.
        /// </summary>
        /// <returns>The newly created object.</returns>
        /// <remarks>Clients should use the constructor for a strongly typed object instance.</remarks>
        internal static ProfilePointbyStationProfileOffsetRule Create()
        {
            return new ProfilePointbyStationProfileOffsetRule();
        }
        /// <summary>
        /// Strongly-typed constructor.
        /// </summary>
        /// <param name="civilModel">The CivilModel object.</param>
        /// <param name="referenceElement">The ProfileEntity.</param>
        /// <param name="distanceAlongEntry">The station DistanceAlongEntry.</param>
        /// <param name="profileOffsetEntry">The signed distance offset from the profile to the profile point.</param>
        /// <param name="positionType">Position hint used if snapping the profile point.</param>
        /// <param name="targetPoint">Initial position of the profile point.</param>
        /// <param name="holdTarget">Whether the target position should be held as opposed to meeting the corresponding station driving constraints.</param>
        public ProfilePointbyStationProfileOffsetRule(CivilModel civilModel, ProfileEntity referenceElement,
            DistanceAlongEntry distanceAlongEntry, SignedDistanceEntry profileOffsetEntry,
            OptionEntry<SnapPositionType> positionType, PointEntity2d targetPoint, bool holdTarget)
            : base(civilModel, targetPoint, holdTarget)
        {
            // Entries are stored under their tag values, so Station and ProfileOffset must keep
            // these tags for the accessors to find them again.
            this.AddEntry((uint)EntryTags.Station, distanceAlongEntry);
            this.AddEntry((uint)EntryTags.ProfileOffset, profileOffsetEntry);
            // The profile is a mandatory reference, so integrity checking reports a rule that has
            // lost it.
            this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferencedElement, referenceElement);
            m_positionType = positionType;
            // Computed only after the entries and reference are registered, because
            // ConstructTarget reads all three.
            UpdateGeometry();
        }
        #endregion

        #region Accessors
        /// <summary>
        /// Gets the ProfileEntity.
        /// </summary>
        public ProfileEntity ReferenceLinearElement
        {
            get
            {
                return this.GetReferenceEntity<ProfileEntity>((uint)ReferenceTag.ReferencedElement);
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
        /// Gets the signed distance offset from the profile to the profile point.
        /// </summary>
        public SignedDistanceEntry ProfileOffset
        {
            get
            {
                return this.GetEntry((uint)EntryTags.ProfileOffset) as SignedDistanceEntry;
            }
        }
        /// <summary>
        /// Sets the station and profile offset values.
        /// </summary>
        public void SetValues(double station, double profileOffset)
        {
            ((DistanceAlongEntry)this.GetEntry((uint)EntryTags.Station)).Value = station;
            ((SignedDistanceEntry)this.GetEntry((uint)EntryTags.ProfileOffset)).Value = profileOffset;
        }
        #endregion

        #region Misc

        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    // The logger is created on first use and then reused for this instance.
                    m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                }
                return m_logger;
            }
        }

        /// <summary>
        /// Evaluates the point constrained as per the referenced profile, profile offset and station.
        /// </summary>
        protected override Bentley.GeometryNET.DPoint3d ConstructTarget()
        {
            // Returned unchanged when the profile is missing or not valid, so callers get the
            // undefined point, not a stale position.
            Bentley.GeometryNET.DPoint3d coordinates = Helper.UndefinedPoint;

            if (this.ReferenceLinearElement == null)
            {
                return coordinates;
            }
            if (this.ReferenceLinearElement.State != State.Valid)
            {
                return coordinates;
            }

            // Stays undefined if the two constraints do not meet.
            Bentley.GeometryNET.DPoint3d profileCoordonate = coordinates;
            // X constraint as per the profile frame
            LinearElement XConstraint = ConstraintElementConstructor.X(this.Station.Value, this.ReferenceLinearElement.Geometry.StartPoint.Coordinates);
            // Profile Offset Constraint
            LinearElement profileOffsetConstraint = ConstraintElementConstructor.ProfileOffset(this.ReferenceLinearElement.ProfileGeometry, this.ProfileOffset.Value);
            // find the point
            LinearIntersectionCollection lic = XConstraint.Intersect(profileOffsetConstraint);
            // Only the first intersection is used; any further ones are ignored.
            if (lic.Count > 0)
            {
                // When the hit lies beyond the ends of the X constraint, the point on its
                // extension is used, so the station may fall outside the constraint's own extent.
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
            // Check the entries (Station, Profile Offset)
            base.CheckIntegrity(report);

            // Reference Geometry is required
            if (this.ReferenceLinearElement == null)
            {
                // The first argument flags each of these logs as an error.
                report.AddLog(true, this, " : Missing ReferenceLinearElement.");
            }
            // ProfileOffset Entry is required
            if (this.ProfileOffset == null)
            {
                report.AddLog(true, this, " : Missing ProfileOffset.");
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
            // Every rule of this kind reports the same snap mode whatever PositionTypeOption
            // holds.
            get { return SnapPositionType.CivilAccudraw; }
        }

        GeometricEntity ISnapMode.Reference1
        {
            // Both snap references point at the one profile, since the point depends on nothing
            // else.
            get { return this.ReferenceLinearElement; }
        }

        GeometricEntity ISnapMode.Reference2
        {
            get { return this.ReferenceLinearElement; }
        }
        #endregion
    }
}
