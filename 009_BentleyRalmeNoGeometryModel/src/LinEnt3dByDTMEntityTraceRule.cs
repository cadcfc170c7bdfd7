/*
 * Traces the path of steepest ascent or descent across a referenced DTM from a stored start point
 * and returns it as a 3D line string. The constructor registers the DTM as mandatory, stores the
 * start point and the minimum low-point depth as entries, keeps the slope direction in a field and
 * then builds the geometry. ConstructTarget picks the trace call from the direction, collects the
 * traced points through a helper and turns them into the result. A terrain-model exception yields
 * null instead.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.TerrainModel;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class LinEnt3dByDTMEntityTraceRule : BaseLinEnt3dRule
        {
        public enum ReferenceTags : uint
            {
            DTMElement = 1,
        
            }

        public enum EntryTags : uint
            {
            ReferencePoint = 1,
            /// <summary>
            /// Follows ReferencePoint, so this entry is keyed by 2.
            /// </summary>
            ReferenceMinLowPointDepth,

            }

        /// <summary>
        /// Up traces maximum ascent; Down, the field's default, traces maximum descent.
        /// </summary>
        public enum SlopeDirection
            {
            Up = 0,
            Down,
            }

        protected LinEnt3dByDTMEntityTraceRule ()
            {
            }

        /// <summary>
        /// Creates an uninitialized Rule
        /// </summary>
        internal static LinEnt3dByDTMEntityTraceRule Create()
            {
            return new LinEnt3dByDTMEntityTraceRule();
            }

        public LinEnt3dByDTMEntityTraceRule(CivilModel civilModel, DTMEntity dtmEntity, PointEntry referencePoint, Bentley.RalmeNo.Objects.OptionEntry<SlopeDirection> slopeDirection, double minLowPointDepth, ILinearEntity3dFactory factory) : base(civilModel)
            {
            AddMandatoryReferenceEntity((uint) ReferenceTags.DTMElement, dtmEntity);

            AddEntry((uint) EntryTags.ReferencePoint, referencePoint);
            // The plain double is wrapped in a new DistanceEntry so it is stored and read like the
            // other entries.
            AddEntry((uint) EntryTags.ReferenceMinLowPointDepth, new DistanceEntry (minLowPointDepth));
            m_slopeDirection = slopeDirection;

            CreateGeometry(factory, true);
            }

        public PointEntry ReferencePoint
            {
            get { return GetEntry((uint) EntryTags.ReferencePoint) as PointEntry; }
            }

        public DistanceEntry ReferenceMinLowPointDepth
            {
            get { return GetEntry((uint) EntryTags.ReferenceMinLowPointDepth) as DistanceEntry; }
            }

        public DTMEntity ReferenceDTMEntity
            {
            get { return GetReferenceEntity<DTMEntity> (((uint) ReferenceTags.DTMElement)); }
            }

        /// <summary>
        /// The direction is a field, not an entry, and ConstructTarget reads it at call time, so a
        /// change through this setter applies to the next build.
        /// </summary>
        public Bentley.RalmeNo.Objects.OptionEntry<SlopeDirection> SlopeDirectionValue
            {
            get { return m_slopeDirection; }
            set { m_slopeDirection = value; }
            }


        /// <summary>
        /// This method constructs the LineString3d that will be used as geometry for this rule's LinearEntity3d.
        /// </summary>
        protected override LinearElement ConstructTarget()
            {
            // A missing DTM or start point returns null before any trace runs.
            if (ReferenceDTMEntity == null)
                {
                return null;
                }
            DTM referenceDtm = ReferenceDTMEntity.DTM;
            if (null == ReferencePoint)
                return null;
            DPoint3d point = ReferencePoint.Value;

            LineString3d ls = null;
            // The helper is passed to the trace call alongside the BrowseTrace delegate. Its
            // points list, read after the call returns, becomes the vertices of the result in the
            // order collected.
            TraceUserArgHelper helper = new TraceUserArgHelper ();
            try
                {
                // Any value other than Up, not only Down, runs the descent trace.
                if (m_slopeDirection.Value == SlopeDirection.Up)
                    {
                    referenceDtm.TraceMaximumAscent (ReferenceMinLowPointDepth.Value, point, new DynamicFeaturesBrowsingDelegate(TraceUserArgHelper.BrowseTrace), helper);
                    }
                else
                    {
                    referenceDtm.TraceMaximumDescent (ReferenceMinLowPointDepth.Value, point, new DynamicFeaturesBrowsingDelegate(TraceUserArgHelper.BrowseTrace), helper);
                    }
                ls = new LineString3d (helper.points.ToArray ());
                }
            catch (TerrainModelNET.DTMException)
                {
                }

            // Null when a DTMException interrupted the trace; other exception types are not caught
            // here.
            return ls;
            }

        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            base.CheckIntegrity(report);

            if (ReferencePoint == null)
                {
                report.AddLog(true, this, " : Missing ReferencePoint.");
                }

            if (null == ReferenceDTMEntity)
                {
                report.AddLog(true, this, " : Missing ReferenceDTMEntity.");
                }

            // Each of the three inputs is logged separately when it is missing.
            if (ReferenceMinLowPointDepth == null)
                {
                report.AddLog(true, this, " : Missing ReferenceMinLowPointDepth.");
                }
            }

        private OptionEntry<SlopeDirection> m_slopeDirection = new OptionEntry<SlopeDirection> (SlopeDirection.Down);
        }

    }
