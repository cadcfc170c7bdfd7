/*
 * Ties a 3D linear entity to a referenced DTM entity and a reference point. The constructor
 * registers the DTM as a mandatory reference and the point as an entry, then calls CreateGeometry
 * with the given factory; CheckIntegrity reports either input when it reads as null.
 */
namespace Bentley.RalmeNo.GeometryModel
    {
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.TerrainModel;
    using Bentley.GeometryNET;
    using Bentley.TerrainModelNET;

    public class LinEnt3dByDTMEntityCatchmentRule : BaseLinEnt3dRule
        {

        /// <summary>
        /// Both tag enums start at 1. These values key the stored reference and entry, so the
        /// constructor and the properties must use the same ones.
        /// </summary>
        public enum ReferenceTags : uint
            {
            DTMElement = 1,
        
            }

        public enum EntryTags : uint
            {
            ReferencePoint = 1,
            }

        protected LinEnt3dByDTMEntityCatchmentRule ()
            {
            }

        /// <summary>
        /// Creates an uninitialized Rule
        /// </summary>
        internal static LinEnt3dByDTMEntityCatchmentRule Create()
            {
            return new LinEnt3dByDTMEntityCatchmentRule();
            }

        /// <summary>
        /// Both inputs are registered before CreateGeometry is called with the factory.
        /// </summary>
        public LinEnt3dByDTMEntityCatchmentRule(CivilModel civilModel, DTMEntity dtmEntity, PointEntry referencePoint, ILinearEntity3dFactory factory) : base(civilModel)
            {
            AddMandatoryReferenceEntity((uint) ReferenceTags.DTMElement, dtmEntity);

            AddEntry((uint) EntryTags.ReferencePoint, referencePoint);

            CreateGeometry(factory, true);
            }

        public PointEntry ReferencePoint
            {
            // The as cast yields null instead of throwing when the stored entry is absent or of
            // another type.
            get { return GetEntry((uint) EntryTags.ReferencePoint) as PointEntry; }
            }

        public DTMEntity ReferenceDTMEntity
            {
            get { return GetReferenceEntity<DTMEntity> (((uint) ReferenceTags.DTMElement)); }
            }

        protected override LinearElement ConstructTarget()
            {
            // Returns null straight away when either the DTM entity or the reference point is
            // missing.
            if (null == ReferenceDTMEntity)
                return null;

            DTM dtm = ReferenceDTMEntity.DTM;
            
            if (null == ReferencePoint)
                return null;

            DPoint3d point = ReferencePoint.Value;
            
            return null; 
            }

        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            // Base checks run first, and then each missing input gets its own log entry.
            base.CheckIntegrity(report);

            if (ReferencePoint == null)
                {
                report.AddLog(true, this, " : Missing ReferencePoint.");
                }

            if (null == ReferenceDTMEntity)
                {
                report.AddLog(true, this, " : Missing ReferenceDTMEntity.");
                }
            }
        }
    }
