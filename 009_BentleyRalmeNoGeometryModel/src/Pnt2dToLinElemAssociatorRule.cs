/*
 * Ties a 2D point entity (reference) to a 2D linear entity (associated) and stores two values
 * about the point's perpendicular foot on the line: its distance along the line and its unsigned
 * distance from it. The two values live in keyed entries tagged 2 and 3. The public constructor
 * adds both entries and computes them, and Evaluate recomputes them and persists the rule.
 * CheckIntegrity reports either entry if it is missing.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.RalmeNo.LinearGeometry;

    /// <summary>Entity association between a point and a linear entity</summary>
    public class Pnt2dToLinElemAssociatorRule : RuleAssociatorBase
    {
        /// <summary>
        /// Adds no entries and runs no calculation; Create builds instances through it.
        /// </summary>
        protected Pnt2dToLinElemAssociatorRule()
        {
        }

        internal static Pnt2dToLinElemAssociatorRule Create()
        {
            return new Pnt2dToLinElemAssociatorRule();
        }

        /// <summary>Constructor that defines a point reference entity and a 2D linear association entity</summary>
        /// <param name="point">The reference point entity</param>
        /// <param name="element">The association linear entity</param>
        public Pnt2dToLinElemAssociatorRule(PointEntity2d point, LinearEntity2d element) : base(point, element)
        {
            // Both entries must exist before CalculateStationOffset runs, because it writes
            // through the Station and Offset getters.
            AddEntry((uint)EntryTag.Station, new DistanceEntry(0.0));
            AddEntry((uint)EntryTag.Offset, new DistanceEntry(0.0));
            CalculateStationOffset();
        }

        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, System.Collections.Generic.IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            CalculateStationOffset();
            objectSpace.PersistChanges(this);
            return new RuleEvaluationReport();
        }

        public DistanceEntry Station
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.Station);
            }
        }

        public DistanceEntry Offset
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.Offset);
            }
        }

        /// <summary>
        /// Requires the reference to be a PointEntity2d and the associated entity a LinearEntity2d.
        /// With any other type the as casts give null and the property access that follows throws.
        /// </summary>
        private void CalculateStationOffset()
        {
            PointEntity2d              point    = ReferenceEntity as PointEntity2d;
            LinearEntity2d              profile = AssociatedEntity as LinearEntity2d;

            Station.Value = profile.Geometry.ProjectPointOnPerpendicular(point.Coordinates).DistanceAlong;
            // The sign of the offset, which tells the side of the line, is dropped: an offset of
            // -3.5 is stored as 3.5.
            Offset.Value = System.Math.Abs(profile.Geometry.ProjectPointOnPerpendicular(point.Coordinates).Offset);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (Offset == null)
            {
                report.AddLog(true, this, " : Missing offset.");
            }

            if (Station == null)
            {
                report.AddLog(true, this, " : Missing Station.");
            }
        }
        public enum EntryTag
        {
            Station = 2,
            Offset  = 3
        }
    }
}
