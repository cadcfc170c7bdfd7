/*
 * Defines a line rule whose line starts at an origin point entry and runs along a direction entry.
 * The constructor stores shallow copies of both entries under fixed tags and seeds the inherited
 * target direction from the direction's parameter. It then builds targets, which runs
 * ConstructLine through LineRule.EvaluateTarget. Reversing turns the stored direction by half a
 * turn and rebuilds. ReverseStatus, set by LineRule.ReverseByMethod, picks which Line factory call
 * builds the line.
 */
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Bentley.RalmeNo.GeometryModel
{
    public class LineByOriginDirectionRule : LineRule
    {
        private static ILogger m_logger;

        private enum EntryTag
        {
            OriginPoint = 1,
            Direction = 2
        }

        protected LineByOriginDirectionRule() : base() { }

        internal static LineByOriginDirectionRule Create()
        {
            return new LineByOriginDirectionRule();
        }

        public LineByOriginDirectionRule(Model.CivilModel civilModel, PointEntry originPoint, DirectionEntry direction) 
            : base(civilModel, direction.Parameter)
        {
            AddEntry((uint)EntryTag.OriginPoint, originPoint.ShallowCopy());
            AddEntry((uint)EntryTag.Direction, direction.ShallowCopy());

            ConstructTargets();
        }

        public PointEntry OriginPoint
        {
            get
            {
                return (PointEntry)GetEntry((uint)EntryTag.OriginPoint);
            }
        }

        public DirectionEntry Direction
        {
            get
            {
                return (DirectionEntry)GetEntry((uint)EntryTag.Direction);
            }
        }

        private ILogger Log
        {
            get
            {
                // The logger is static, so one instance serves the whole class, named after the
                // runtime type of whichever instance reads Log first.
                if (m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                }
                return m_logger;
            }
        }

        protected override Line ConstructLine()
        {
            // When ReverseStatus is ByDistance the line comes from Line.Create3 instead of
            // Line.Create2, with the same origin, direction and fixed length of 10000; None and
            // ByPoint both use Create2.
            if (this.ReverseStatus == ReverseStatusState.ByDistance)
            {
                return Line.Create3(OriginPoint.PointElement.Coordinates, Direction.Value, 10000);
            }
            else
            {
                return Line.Create2(OriginPoint.PointElement.Coordinates, Direction.Value, 10000);
            }
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (OriginPoint == null)
            {
                report.AddLog(true, this, " : Missing OriginPoint.");
            }

            if (Direction == null)
            {
                report.AddLog(true, this, " : Missing Direction.");
            }
        }

        /// <summary>
        /// The method argument is ignored: every reversal adds BCMath.Angle_PI to the stored
        /// direction, so 0.5 becomes 0.5 + Angle_PI, and the rebuild then copies the new line
        /// direction into TargetDirection.
        /// </summary>
        protected override void Reverse(SegmentDefinitionMethod method)
        {
            Direction.Value += BCMath.Angle_PI;
            ConstructTargets();
        }

        internal override Entry OriginPointEntry
        {
            get
            {
                return GetEntry((uint)EntryTag.OriginPoint);
            }
        }

        internal override PointEntity2d OriginPointEntity
        {
            get
            {
                return (OriginPointEntry as PointEntry).PointElement;
            }
        }
    }
}
