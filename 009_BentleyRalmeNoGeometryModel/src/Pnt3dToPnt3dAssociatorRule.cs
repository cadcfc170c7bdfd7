/*
 * Ties two 3D point entities and stores two values: the absolute elevation difference between
 * them, in the entry tagged 3, and the slope, in the entry tagged 2. The slope is that difference
 * divided by their horizontal distance. The public constructor adds both entries and computes
 * them. Evaluate recomputes them and persists the rule, and CheckIntegrity reports a missing
 * entry.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.GeometryNET;

    /// <summary>Entity association between two 3D points</summary>
    public class Pnt3dToPnt3dAssociatorRule : RuleAssociatorBase
    {
        /// <summary>
        /// Adds no entries and runs no calculation; Create builds instances through it.
        /// </summary>
        protected Pnt3dToPnt3dAssociatorRule()
        {
        }

        internal static Pnt3dToPnt3dAssociatorRule Create()
        {
            return new Pnt3dToPnt3dAssociatorRule();
        }

        /// <summary>Constructor that defines a 3D point entity association</summary>
        /// <param name="refPoint">The reference 3D point</param>
        /// <param name="associatedPoint">The association 3D point</param>
        public Pnt3dToPnt3dAssociatorRule(PointEntity3d refPoint, PointEntity3d associatedPoint) : base(refPoint, associatedPoint)
        {
            AddEntry((uint)EntryTag.Slope, new SlopeEntry(0.0));
            AddEntry((uint)EntryTag.VerticalOffset, new DistanceEntry(0.0));
            CalculateSlopeVerticalOffset();
        }

        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, System.Collections.Generic.IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            CalculateSlopeVerticalOffset();
            objectSpace.PersistChanges(this);
            return new RuleEvaluationReport();
        }

        public DistanceEntry VerticalOffset
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.VerticalOffset);
            }
        }

        public SlopeEntry Slope
        {
            get
            {
                return (SlopeEntry)GetEntry((uint)EntryTag.Slope);
            }
        }

        /// <summary>
        /// Requires both entities to be PointEntity3d; otherwise the as casts give null and the
        /// next lines throw.
        /// </summary>
        private void CalculateSlopeVerticalOffset()
        {
            PointEntity3d point1 = ReferenceEntity as PointEntity3d;
            PointEntity3d point2 = AssociatedEntity as PointEntity3d;
            DPoint3d pt3d = point2.Coordinates;
            double distance = point1.Coordinates.DistanceXY(pt3d);
            double verticalOffset = System.Math.Abs(point2.Elevation - point1.Elevation);
            // Example: points 20 apart in XY at elevations 5 and 8 give an offset of 3 and a slope
            // of 0.15. When the points share X and Y, the distance is 0 and the double division
            // yields positive infinity, or NaN if the elevations are also equal.
            Slope.Value = verticalOffset / distance;
            VerticalOffset.Value = verticalOffset;
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);

            if (Slope == null)
            {
                report.AddLog(true, this, " : Missing Slope.");
            }

            if (VerticalOffset == null)
            {
                report.AddLog(true, this, " : Missing VerticalOffset.");
            }
        }
        public enum EntryTag
        {
            Slope = 2,
            VerticalOffset = 3
        }
    }
}
