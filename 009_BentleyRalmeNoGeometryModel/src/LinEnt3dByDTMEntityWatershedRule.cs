using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Creates a contour inside a point within a minimum depth. See paragraph 6.6.6 of [IDCM_3_0].
    /// </summary>
    public class LinEnt3dByDTMEntityWatershedRule : BaseLinEnt3dRule
    {
        /// <summary>
        /// Default constructor used by Schema Reader
        /// </summary>
        protected LinEnt3dByDTMEntityWatershedRule()
        {
        }


        /// <summary>
        /// Create a parameter-less rule instance. May be used for activation purpose. <see cref="!:ICifModel.ObtainRule<T>()" />
        /// </summary>
        internal static LinEnt3dByDTMEntityWatershedRule Create()
        {
            return new LinEnt3dByDTMEntityWatershedRule();
        }

        /// <summary>
        /// Entry tags used for persistence and edition
        /// </summary>
        public enum EntryTags : int
        {
            /// <summary>
            /// Tag associated to the <see cref="ReferencePoint" /> entry
            /// </summary>
            ReferencePoint = 1,
            /// <summary>
            /// Tag associated to the <see cref="MinimumDepth" /> entry
            /// </summary>
            MinimumDepth = 2,
            /// <summary>
            /// Tag associated to the <see cref="TotalArea" /> entry
            /// </summary>
            TotalArea = 3,
            /// <summary>
            /// Tag associated to the <see cref="SumpPoint" /> entry
            /// </summary>
            SumpPoint = 4
        }

        /// <summary>
        /// Reference tags used for persistence and edition
        /// </summary>
        public enum ReferenceTags : int
        {
            /// <summary>
            /// Tag associated to the <see cref="ReferenceDTMEntity" /> reference
            /// </summary>
            DTMElement = 1
        }

        /// <summary>
        /// Construct an instance from entities. 
        /// </summary>
        /// <param name="civilModel">CivilModel containing the LinEnt3dByDTMEntityWatershedRule</param>
        /// <param name="dtmEntity">Reference to the dtm entity containing the slope surface.</param>
        /// <param name="referencePoint">Reference Point.</param>
        /// <param name="minimumDepth">Minimum depth for find the sump point.</param>
        /// <param name="factory">Factory allowing the construction of an instance from the rule.</param>
        public LinEnt3dByDTMEntityWatershedRule(CivilModel civilModel, DTMEntity dtmEntity, PointEntry referencePoint, DistanceEntry minimumDepth, ILinearEntity3dFactory factory)
            : base(civilModel)
        {
            // The surface entity is mandatory; CheckIntegrity still logs it because the reference
            // may be gone later.
            AddMandatoryReferenceEntity((uint)ReferenceTags.DTMElement, dtmEntity);
            AddEntry((uint)EntryTags.ReferencePoint, referencePoint);
            AddEntry((uint)EntryTags.MinimumDepth, minimumDepth);
            // Total area starts at zero and the sump point at the origin, so both outputs exist
            // before any computation.
            AddEntry((uint)EntryTags.TotalArea, new AreaEntry(0.0));
            AddEntry((uint)EntryTags.SumpPoint,new PointEntry(PointEntity3d.Create(new Bentley.GeometryNET.DPoint3d()),true));
            // Geometry is built at the end of construction, after all entries exist, because
            // ConstructTarget reads them.
            CreateGeometry(factory, true);
        }

        /// <summary>
        /// Return the reference point
        /// </summary>
        public PointEntry ReferencePoint
        {
            get { return GetEntry((uint)EntryTags.ReferencePoint) as PointEntry; }
        }

        /// <summary>
        /// Returns reference to the dtm entity.
        /// </summary>
        public DTMEntity ReferenceDTMEntity
        {
            get { return GetReferenceEntity<DTMEntity>((uint)ReferenceTags.DTMElement); }
        }

        private string m_surfaceName;
        /// <summary>
        /// Returns or sets the watershed surface name.
        /// </summary>
        public string SurfaceName
        {
            get { return m_surfaceName; }
            set { m_surfaceName = value; }
        }
        /// <summary>
        /// Return the total area computed by the rule.
        /// </summary>
        public AreaEntry TotalArea
        {
            get { return (AreaEntry)GetEntry((uint)EntryTags.TotalArea); }
        }
        /// <summary>
        /// Return the minimum depth in which the sump will be determined.
        /// </summary>
        public DistanceEntry MinimumDepth
        {
            get { return (DistanceEntry)GetEntry((uint)EntryTags.MinimumDepth); }
        }
        /// <summary>
        /// Return the sump point computed by the rule.
        /// </summary>
        public PointEntry SumpPoint
        {
            get { return (PointEntry)GetEntry((uint)EntryTags.SumpPoint); }
        }
        /// <summary>
        /// Override LinearElement construction
        /// </summary>
        /// <returns></returns>
        override protected LinearElement ConstructTarget()
        {
            try
            {
                // With no surface the method returns null before TotalArea is touched, so the
                // previous area is kept.
                if (this.ReferenceDTMEntity == null)
                {
                    return null;
                }
                DTM theDTM = this.ReferenceDTMEntity.DTM;
                Bentley.GeometryNET.DPoint3d thePoint = this.ReferencePoint.Value;
                // The drape result is not stored, and the sump point and total area are not
                // updated here.
                theDTM.DrapePoint(thePoint);
                return null;
            }
            catch
            {
            }
            // Reached only when an exception is thrown in the try block, so a failure leaves the
            // area at zero.
            TotalArea.Value = 0.0;
            return null;
        }

        /// <summary>
        /// Perform integrity checks.
        /// </summary>
        /// <param name="report">Assembles information about a model’s integrity status.</param>
        override protected void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            // Each missing reference or entry is logged separately, so one report lists every gap.
            if (ReferencePoint == null)
                report.AddLog(true, this, " : Missing ReferencePoint.");
            if (ReferenceDTMEntity == null)
                report.AddLog(true, this, " : Missing ReferenceDTMEntity.");
            if (MinimumDepth == null)
                report.AddLog(true, this, " : Missing MinimumDepth.");
            if (SumpPoint == null)
                report.AddLog(true, this, " : Missing SumpPoint.");
            if (TotalArea == null)
                report.AddLog(true, this, " : Missing TotalArea.");
        }
    }
}
