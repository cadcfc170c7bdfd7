using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base class for equal space rule
    /// </summary>
    public abstract class BaseEqualSpacedPointRule : BaseEntity2dRule
    {
        /// <summary>
        /// Chooses whether points are placed between two points or along an element.
        /// </summary>
        public enum PlacementMethod
        { 
            BetweenPoints, 
            AlongElement,
        };

        #region Entry Tag Enumeration

        /// <summary>
        /// Entry tag enumeration
        /// </summary>
        protected enum EntryTag
        {
            /// <summary>
            /// Mid point between the start and end points
            /// </summary>
            MidPoint = 1,
            /// <summary>
            /// Start point
            /// </summary>
            StartPoint = 2,
            /// <summary>
            /// End point
            /// </summary>
            EndPoint = 3,
            /// <summary>
            /// Number of points
            /// </summary>
            NumberOfPoints = 4,
            /// <summary>
            /// Interval between equal spaced points
            /// </summary>
            Interval = 5,
            /// <summary>
            /// Offset from the start point in perpendicular direction
            /// </summary>
            Offset = 6,
            /// <summary>
            /// Mode of points settings with respect to elevation
            /// </summary>
            ElevationMode = 7,
            /// <summary>
            /// Mode of points rotation
            /// </summary>
            RotationMode = 8,
            /// <summary>
            /// Horizontal rotation
            /// </summary>
            Rotation = 9,
            /// <summary>
            /// Distance along
            /// </summary>
            StartDistance = 10,
            /// <summary>
            /// End distance
            /// </summary>
            EndDistance = 11,
            /// <summary>
            /// Cardinal point on target entity
            /// </summary>
            CardinalPoint = 12
        };

        #endregion

        #region Members

        /// <summary>
        /// Reverse status
        /// For seeding purpose only , not a persistable property
        /// </summary>
        private bool m_reverse;
        /// <summary>
        /// Interval between the points
        /// </summary>
        protected DistanceEntry m_interval;
        /// <summary>
        /// Start distance from the modified entity's start point
        /// </summary>
        protected DistanceAlongEntry m_startDistance;

        /// <summary>
        /// End distance from the modified entity's end point
        /// </summary>
        protected DistanceAlongEntry m_endDistance;

        /// <summary>
        /// Offset from original direction
        /// </summary>
        protected OffsetEntry m_offset;

        /// <summary>
        /// Number points
        /// </summary>
        protected IntegerEntry m_numberOfPoints = new IntegerEntry();

        /// <summary>
        /// Rotation mode
        /// </summary>
        protected OptionEntry<EqualSpacePointRuleController.RotationMode> m_rotationMode =
            new OptionEntry<EqualSpacePointRuleController.RotationMode>(EqualSpacePointRuleController.RotationMode.None);

        /// <summary>
        /// Elevation mode
        /// </summary>
        protected OptionEntry<EqualSpacePointRuleController.ElevationMode> m_elevationMode =
            new OptionEntry<EqualSpacePointRuleController.ElevationMode>(EqualSpacePointRuleController.ElevationMode.None);

        #endregion

        /// <summary>
        /// Default constructor
        /// </summary>
        protected internal BaseEqualSpacedPointRule()
        {
        }

        #region Properties

        /// <summary>
        /// Unlike the other entry properties, this one reads the field directly instead of the
        /// entry registered under its tag.
        /// </summary>
        internal IntegerEntry NumberOfPoints
        {
            get { return m_numberOfPoints; }
            set { m_numberOfPoints = value; }
        }

        /// <summary>
        /// The getter reads the registered entry, while the setter only changes the field, so a
        /// value set here is not returned by the getter.
        /// </summary>
        internal DistanceEntry Interval
        {
            get { return (DistanceEntry)GetEntry((uint)EntryTag.Interval); }
            set { m_interval = value; }
        }

        internal DistanceAlongEntry StartDistance
        {
            get { return (DistanceAlongEntry)GetEntry((uint)EntryTag.StartDistance); }
            set { m_startDistance = value; }
        }

        internal DistanceAlongEntry EndDistance
        {
            get { return (DistanceAlongEntry)GetEntry((uint)EntryTag.EndDistance); }
            set { m_endDistance = value; }
        }

        internal PointEntry StartPoint
        {
            get { return (PointEntry)GetEntry((uint)EntryTag.StartPoint); }
        }

        internal PointEntry EndPoint
        {
            get { return (PointEntry)GetEntry((uint)EntryTag.EndPoint); }
        }

        internal PointEntry MidPoint
        {
            get { return (PointEntry)GetEntry((uint)EntryTag.MidPoint); }
        }

        internal OffsetEntry Offset
        {
            get { return (OffsetEntry)GetEntry((uint)EntryTag.Offset); }
            // The setter does nothing; the offset is only read through its tag.
            set {  }
        }

        /// <summary>
        /// Gets/Sets elevation mode
        /// </summary>
        public Objects.OptionEntry<EqualSpacePointRuleController.ElevationMode> ElevationMode
        {
            get { return m_elevationMode; }
            set { m_elevationMode = value; }
        }

        /// <summary>
        /// Gets/Sets rotation mode
        /// </summary>
        public Objects.OptionEntry<EqualSpacePointRuleController.RotationMode> RotationMode
        {
            get { return m_rotationMode; }
            set { m_rotationMode = value; }
        }

        /// <summary>
        /// Rotation
        /// </summary>
        internal DirectionEntry Rotation
        {
            get { return (DirectionEntry)GetEntry((uint)EntryTag.Rotation); }
        }

        /// <summary>
        /// Reverse status
        /// </summary>
        internal bool ReverseStatus
        {
            get { return m_reverse; }
            set { m_reverse = value; }
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Gets target as PointOrderedList
        /// </summary>
        internal PointOrderedList TargetPointOrderedList
        {
            get
            {
                return TargetEntity as PointOrderedList;
            }
        }

        /// <summary>
        /// Target linear component
        /// For seeding purposes only
        /// </summary>
        public LinearElement TargetLinearEntity3d
        {
            get
            {
                // The line runs from the start point to the end point, so both entries must be
                // registered.
                DPoint3d ptStart = this.StartPoint.Value;
                DPoint3d ptEnd = this.EndPoint.Value;
                return Line.Create1(ptStart, ptEnd);
            }
        }

        /// <summary>
        /// Returns the 2D Space associated with this rule
        /// </summary>
        public override TwoDSpace TargetTwoDSpace
        {
            get
            {
                if (TargetPointOrderedList != null)
                {
                    // Null when there is no target or it does not lie in a two-dimensional space.
                    return TargetPointOrderedList.GeometricSpace as TwoDSpace;
                }
                else
                {
                    return null;
                }
            }
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Create target as polyline
        /// </summary>
        protected void CreateTarget(IPointOrderedListFactory factory)
        {
            IEnumerable<DPoint3d> points = this.CreateGeometry();
            PointOrderedList target = factory.CreatePointOrderedList(points);
            SetTargetEqualSpacedPoints(target);
        }

        private void SetTargetGeometry(IObjectTracker objectSpace, IEnumerable<DPoint3d> points)
        {
            // Existing point entities are moved in place, so their identities are kept where the
            // count allows; extra points are added and surplus ones removed.
            int i = 0;
            foreach (DPoint3d pnt in points)
            {
                if (i < TargetPointOrderedList.PointCount)
                {
                    TargetPointOrderedList.GetPointEntityAt(i).Coordinates = pnt;
                }
                else
                {
                    // New points assume the target lies in a plan space; any other space type
                    // leaves this null.
                    PlanSpace geometricSpace = TargetPointOrderedList.GeometricSpace as PlanSpace;
                    TargetPointOrderedList.Add(geometricSpace.GetPointEntity2dInPlanFactory().CreatePointEntity2d(pnt) as PointEntity2dInPlan);
                }
                i++;
            }
            // Removal runs from the end down to the first unused index so earlier indices stay
            // valid while removing; for 7 old points and 4 new ones, indices 6, 5, 4 go.
            for (int j = TargetPointOrderedList.PointList.Count - 1; j >= i; j--)
            {
                TargetPointOrderedList.RemoveAt(j);
            }
            // Changes are persisted only when an object space is given.
            if (objectSpace != null)
            {
                objectSpace.PersistChanges(this);
            }
        }

        private void SetTargetEqualSpacedPoints(PointOrderedList target)
        {
            // The old target is removed before the new one is set, so the rule has only one
            // target.
            RemoveTargetEntity();
            SetTargetEntity(target);
        }

        /// <summary>
        /// Evaluate target
        /// </summary>
        /// <param name="objectSpace">ObjectSpace to associate</param>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            // Re-evaluation updates the existing target in place instead of creating a new one.
            IEnumerable<DPoint3d> points = this.CreateGeometry();
            SetTargetGeometry(objectSpace, points);
        }

        /// <summary>
        /// Gets the construction geometry i.e. TargetGeometry, which is an PointOrderedList currently
        /// </summary>
        public override GeometricEntity TargetGeometricEntity
        {
            get
            {
                return TargetPointOrderedList;
            }
        }

        /// <summary>
        /// Gets the tag associated with the TargetGeometry which is a PointOrderedList currently
        /// </summary>
        protected override uint TargetEntityTag
        {
            get
            {
                // The only target tag; value zero.
                return (uint)TargetTags.TargetGeometry;
            }
        }

        /// <summary>
        /// Abstract method to be implemented by derived classes for create geometry
        /// </summary>
        /// <returns></returns>
        protected abstract IList<DPoint3d> CreateGeometry();

        #endregion

        #region Private Declarations

        /// <summary>
        /// Target tags
        /// </summary>
        private enum TargetTags
        {
            /// <summary>
            /// For target geometry
            /// </summary>
            TargetGeometry = 0x0000
        }
        #endregion
    }
}
