/*
 * Defines a line rule whose line runs from an origin point entry through a second point entry.
 * Both entries are stored as shallow copies under EntryTag values. ConstructTargets runs at the
 * end of the constructor, so TargetDirection reflects the two points at once. ConstructLine yields
 * null while either point is absent or undefined, which makes LineRule.IsValid false. Reversing
 * either rebuilds with the endpoint order swapped by ReverseStatus or exchanges the point elements
 * held by the two entries.
 */
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.ECSystem.Logging;
using Bentley.Logging;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    public class LineByOriginThroughPointRule : LineRule
    {
        static private ILogger m_logger;
        internal enum EntryTag
        {
            OriginPoint = 1,
            ThroughPoint = 2
        }

        protected LineByOriginThroughPointRule() : base() { }

        internal static LineByOriginThroughPointRule Create()
        {
            return new LineByOriginThroughPointRule();
        }

        public LineByOriginThroughPointRule(Model.CivilModel civilModel, PointEntry originPoint, PointEntry throughPoint) 
            : base(civilModel)
        {
            AddEntry((uint)EntryTag.OriginPoint, originPoint.ShallowCopy());
            AddEntry((uint)EntryTag.ThroughPoint, throughPoint.ShallowCopy());

            ConstructTargets();
        }

        public PointEntry OriginPoint
        {
            get
            {
                return (PointEntry)GetEntry((uint)EntryTag.OriginPoint);
            }
        }

        public PointEntry ThroughPoint
        {
            get
            {
                return (PointEntry)GetEntry((uint)EntryTag.ThroughPoint);
            }
        }

        private ILogger Log
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = LoggerManager.CreateLogger(GetType().ToString());
                }
                return m_logger;
            }
        }

        protected override Line ConstructLine()
        {
            Log.debug("Start LineByOriginThroughPointRule ConstructLine [{0}]", DebugID);

            // An undefined origin or through point leaves the rule invalid (IsValid is false),
            // which also stops segments built on it.
            if ((null == OriginPoint) || (Helper.IsPointUndefined(OriginPoint.PointElement.Coordinates)) ||
                (null == ThroughPoint) || (Helper.IsPointUndefined(ThroughPoint.PointElement.Coordinates)))
            {
                return null;
            }

            // ByDistance builds the line from the through point back to the origin, so its
            // direction flips; ByPoint and None keep origin-to-through order, because a ByPoint
            // reversal swaps the entries' points instead.
            if (this.ReverseStatus == ReverseStatusState.ByDistance)
            {
                return Line.Create1(ThroughPoint.PointElement.Coordinates, OriginPoint.PointElement.Coordinates);
            }
            else
            {
                return Line.Create1(OriginPoint.PointElement.Coordinates, ThroughPoint.PointElement.Coordinates);
            }
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (OriginPoint == null)
            {
                report.AddLog(true, this, " : Missing OriginPoint.");
            }

            if (ThroughPoint == null)
            {
                report.AddLog(true, this, " : Missing ThroughPoint.");
            }
        }

        protected override void Reverse(SegmentDefinitionMethod method)
        {
            // For Distance, ReverseByMethod has already changed ReverseStatus before calling this,
            // so rebuilding is enough for ConstructLine to swap the endpoints.
            if (SegmentDefinitionMethod.Distance == method)
            {
                ConstructTargets();
                return;
            }

            PointEntry oldOriginPoint = (PointEntry)GetEntry((uint)EntryTag.OriginPoint);
            PointEntry oldThroughPoint = (PointEntry)GetEntry((uint)EntryTag.ThroughPoint);

            // ReplaceTargetEntity is given the through point element, which after the swap below
            // becomes OriginPointEntity.
            ReplaceTargetEntity(oldThroughPoint.PointElement);
            // The origin element is saved first because the next line overwrites it in the origin
            // entry; without it both entries would end up holding the through point element.
            PointEntity2d oldOriginPointEntity = oldOriginPoint.PointElement;
            oldOriginPoint.SetNewPointElement(oldThroughPoint.PointElement);
            oldThroughPoint.SetNewPointElement(oldOriginPointEntity);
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
                // The null-conditional yields null when no origin entry is stored, so
                // LineRule.CheckIntegrity reports the missing origin entity instead of throwing.
                return (OriginPointEntry as PointEntry)?.PointElement;
            }
        }
    }
}
