/*
 * Ties two point entities and stores two values in entries tagged 2 and 3: the horizontal distance
 * between them, and the direction of the vector from the reference point to the associated point.
 * Both public constructors add the entries and then compute them. Evaluate recomputes them and
 * persists the rule, and CheckIntegrity reports a missing entry. Whichever constructor built the
 * rule, the calculation reads both entities through PointEntity2d casts.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.GeometryNET;

    /// <summary>Entity association between two points</summary>
    public class Pnt2dToPnt2dAssociatorRule : RuleAssociatorBase
    {
        /// <summary>
        /// Adds no entries and runs no calculation; Create builds instances through it.
        /// </summary>
        protected Pnt2dToPnt2dAssociatorRule()
        {
        }

        internal static Pnt2dToPnt2dAssociatorRule Create()
        {
            return new Pnt2dToPnt2dAssociatorRule();
        }

        /// <summary>Constructor that defines a 2D reference entity and a 2D association entity</summary>
        /// <param name="refPoint">The reference 2D point</param>
        /// <param name="associatedPoint">The association 2D point</param>
        public Pnt2dToPnt2dAssociatorRule(PointEntity2d refPoint, PointEntity2d associatedPoint) : base(refPoint, associatedPoint)
        {
            AddEntry((uint)EntryTag.Direction, new DirectionEntry(0.0));
            AddEntry((uint)EntryTag.Distance,  new DistanceEntry(0.0));
            CalculateDirectionDistance();
        }

        /// <summary>Constructor that defines a 3D reference entity and a 3D association entity</summary>
        /// <param name="refPoint">The reference 3D point</param>
        /// <param name="associatedPoint">The association 3D point</param>
        public Pnt2dToPnt2dAssociatorRule(PointEntity3d refPoint, PointEntity3d associatedPoint) : base(refPoint, associatedPoint)
        {
            // The entry types match the casts in the Direction and Distance getters.
            AddEntry((uint)EntryTag.Direction, new DirectionEntry(0.0));
            AddEntry((uint)EntryTag.Distance, new DistanceEntry(0.0));
            // Runs after both entries are added, because CalculateDirectionDistance writes through
            // the Direction and Distance getters.
            CalculateDirectionDistance();
        }

        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, System.Collections.Generic.IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
        {
            CalculateDirectionDistance();
            objectSpace.PersistChanges(this);
            return new RuleEvaluationReport();
        }

        public DirectionEntry Direction
        {
            get
            {
                return (DirectionEntry)GetEntry((uint)EntryTag.Direction);
            }
        }

        public DistanceEntry Distance
        {
            get
            {
                return (DistanceEntry)GetEntry((uint)EntryTag.Distance);
            }
        }

        private void CalculateDirectionDistance()
        {
            PointEntity2d point1 = ReferenceEntity as PointEntity2d;
            PointEntity2d point2 = AssociatedEntity as PointEntity2d;
            // Built from the associated point's X and Y only, for the XY distance on the next
            // line.
            DPoint3d point3 = new DPoint3d(point2.Coordinates.X, point2.Coordinates.Y);

            // Horizontal distance: a reference at (0,0) and an associated point at (3,4) give 5.
            Distance.Value = point1.Coordinates.DistanceXY(point3);
            DPoint3d point4 = point1.Coordinates;
            DPoint3d point5 = point2.Coordinates;
            // The vector runs from the reference point to the associated point, so swapping the
            // two entities reverses the direction. Unlike the distance, it is built from the full
            // coordinates.
            DVector3d vec = new DVector3d(point4, point5);
            Direction.Value = Bentley.RalmeNo.LinearGeometry.Helper.GetVectorDirection(vec);
        }

        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            base.CheckIntegrity(report);
            if (Direction == null)
            {
                report.AddLog(true, this, " : Missing Direction.");
            }

            if (Distance == null)
            {
                report.AddLog(true, this, " : Missing Distance.");
            }
        }
        public enum EntryTag
        {
            Direction = 2,
            Distance = 3
        }
    }
}
