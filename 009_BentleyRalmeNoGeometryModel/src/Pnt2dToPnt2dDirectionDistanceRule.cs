using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.ECSystem.Logging;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// this rule will construct a target point at a specified distance and direction from a reference point
    /// </summary>
    public class Pnt2dToPnt2dDirectionDistanceRule : BasePointEntity2dRule
    {
        /// <summary>
        /// Entry position/order for the 2d Reference Point
        /// </summary>
        public enum EntryTag
        {
            /// <summary>
            /// The first entry has no summary of its own; its value is 0, and the constructors add
            /// entries under these numeric values, so reordering the members changes which slot
            /// each entry is stored and read under.
            /// </summary>
            Point,
            /// <summary>
            /// Entry position/order for the 2d Direction
            /// </summary>
            Direction,
            /// <summary>
            /// Entry position/order for the 2d Distance
            /// </summary>
            Distance
        };

        /// <summary>
        /// Created on first use by the Log property rather than in a constructor, so rules built
        /// through Create or the protected constructor also get a logger.
        /// </summary>
        private Bentley.Logging.ILogger m_logger;

        /// <summary>
        /// Default constructor
        /// </summary>
        protected Pnt2dToPnt2dDirectionDistanceRule()
        {
        }

        /// <summary>
        /// Create new rule.
        /// </summary>
        /// <returns>Returns a new rule.</returns>
        internal static Pnt2dToPnt2dDirectionDistanceRule Create()
        {
            // Builds a rule with no entries; the entries are expected to be filled in afterwards,
            // and until then the accessors and CheckIntegrity see them as missing.
            return new Pnt2dToPnt2dDirectionDistanceRule();
        }
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="referencePnt2d"></param>
        /// <param name="direction"></param>
        /// <param name="distance"></param>
        /// <param name="factory"> Point Entity 2d factory</param>
        public Pnt2dToPnt2dDirectionDistanceRule(PointEntry referencePnt2d, DirectionEntry direction, DistanceEntry distance, IPointEntity2dFactory factory)
        {
            // Entries must be added before CreateGeometry, because building the target reads the
            // point, direction and distance back through these tags.
            AddEntry((uint)EntryTag.Point, referencePnt2d);
            AddEntry((uint)EntryTag.Direction, direction);
            AddEntry((uint)EntryTag.Distance, distance);
            CreateGeometry(factory);
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="referencePnt2d"></param>
        /// <param name="direction"></param>
        /// <param name="distance"></param>
        /// <param name="target"></param>
        public Pnt2dToPnt2dDirectionDistanceRule(PointEntry referencePnt2d, DirectionEntry direction, DistanceEntry distance, PointEntity2d target)
            :base(target)
        {
            // The target is already supplied to the base, so the entries are added first and
            // UpdateGeometry then moves that existing point to the computed position.
            AddEntry((uint)EntryTag.Point, referencePnt2d);
            AddEntry((uint)EntryTag.Direction, direction);
            AddEntry((uint)EntryTag.Distance, distance);
            UpdateGeometry();
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public DirectionEntry Direction
        {
            // The cast assumes the entry stored under this tag is a DirectionEntry; a different
            // type stored there fails here at the cast.
            get { return (DirectionEntry)GetEntry((uint)EntryTag.Direction); }
        }

        /// <summary>
        /// Accessor
        /// </summary>
        public DistanceEntry Distance
        {
            get { return (DistanceEntry)GetEntry((uint)EntryTag.Distance); }
        }
        /// <summary>
        /// Accessor
        /// </summary>
        public PointEntry ReferencePoint
        {
            get { return (PointEntry)GetEntry((uint)EntryTag.Point); }
        }

        private Bentley.Logging.ILogger Log
        {
            get
            {
                if (null == m_logger)
                {
                    // The logger is named after the runtime type, so a derived rule logs under its
                    // own name.
                    m_logger = LoggerManager.CreateLogger(this.GetType().ToString());
                }
                return m_logger;
            }
        }

        /// <summary>
        /// Constructs the target entity
        /// <see cref="Bentley.RalmeNo.Model.Rule.ConstructTarget"/>
        /// </summary>
        /// <returns>DPoint3d</returns>
        protected override DPoint3d ConstructTarget()
        {
            // All three entries must be present; a missing entry throws here on .Value, which
            // CheckIntegrity reports separately as a missing entry.
            return LinearGeometry.Helper.GetPointAtDistanceAndDirection(ReferencePoint.Value, Direction.Value, Distance.Value);
        }

        /// <summary>
        /// consistency checks
        /// </summary>
        /// <param name="report"></param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            // Each check adds its own log entry, so a rule missing several entries reports all of
            // them, not just the first.
            if (ReferencePoint == null)
            {
                report.AddLog(true, this, " : Missing ReferencePointEntry.");
            }
            if (Distance == null)
            {
                report.AddLog(true, this, " : Missing Distance.");
            }
            if (Direction == null)
            {
                report.AddLog(true, this, " : Missing Direction.");
            }
        }
    }
}
