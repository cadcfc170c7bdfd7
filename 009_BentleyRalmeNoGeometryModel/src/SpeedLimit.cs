/*
 * Models a speed limit over a range of stations along a plan alignment, holding a speed, an
 * acceleration that defaults to 0.8, and a Location option that defaults to Mid. The internal
 * constructor turns the start and end stations into two constrained points on the reference
 * alignment. Each point is wrapped in a StationPoint and kept in its own object holder. The
 * alignment and plan geometry are not stored here; they are read through the parent speed table in
 * ParentHolder, so both stay null until that holder refers to a SpeedTable. Station reads and
 * writes go through the held StationPoint objects.
 */
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class SpeedLimit : Entity
        {
        /// <summary>
        /// The location of the speed limit, for retrieving the speed from the speed table.
        /// </summary>
        public enum Location {
          /// <summary>
          /// Begin
          /// </summary>
          Begin = 1,
          /// <summary>
          /// Mid - this is the default value in ctor
          /// </summary>
          Mid = 2, 
          /// <summary>
          /// End
          /// </summary>
          End = 3 };

        /// <summary>
        /// NOTE: For internal use only (There is a workaround in place for current SS2/3 IModelObject inheritance limitations)
        /// </summary>
        private SpeedLimit() {}

#region Internal Implementation
        /// <summary>
        /// When the reference is null or does not lie in a PlanSpace, no station points are created
        /// and StartStation and EndStation both read 0.0, while speed, acceleration and location
        /// are still set. When a plan space is found, table must not be null, because its
        /// SpeedTableRule is passed in when both points are created.
        /// </summary>
        internal SpeedLimit(SpeedTable table, double startStation, double endStation, LinearEntity2dInPlan reference, double designSpeed, double acceleration, Location location)
          {
          // Set the limit based on a range of stations.
          DistanceAlongEntry startAlongEntry = new DistanceAlongEntry(startStation);
          DistanceAlongEntry endAlongEntry = new DistanceAlongEntry(endStation);
          PlanSpace planSpace = reference?.GeometricSpace as PlanSpace;
          if (null != planSpace)
            {
            // start point
            DPoint3d startPoint = reference.BaseGeometry.GetPointAtDistanceOffset(startStation, 0).Coordinates;
            // The point is taken on the reference's base geometry at zero offset, so it lies on
            // the alignment itself, and the Parameter of the matching DistanceAlongEntry is passed
            // along with it.
            ConstrainedPointEntity2d startConstrainedPoint = planSpace.CreateConstrainedPointEntity2d(int.MaxValue, table.SpeedTableRule, reference, startPoint, false, startAlongEntry.Parameter);
            this.StartStationPointHolder.ObjectReference = StationPoint.Create(startConstrainedPoint);
            // end point
            DPoint3d endPoint = reference.BaseGeometry.GetPointAtDistanceOffset(endStation, 0).Coordinates;
            ConstrainedPointEntity2d endConstrainedPoint = planSpace.CreateConstrainedPointEntity2d(int.MaxValue, table.SpeedTableRule, reference, endPoint, false, endAlongEntry.Parameter);
            this.EndStationPointHolder.ObjectReference = StationPoint.Create(endConstrainedPoint);
            }
          this.Speed = designSpeed;
          
          // Replaces the 0.8 field default with the caller's value.
          this.Acceleration = acceleration;
          this.LocationOption.Value = location;
          }

        /// <summary>
        /// Produces an instance with empty holders: no parent, no station points, speed 0,
        /// acceleration 0.8 and location Mid, so station reads return 0.0 until the holders are
        /// filled.
        /// </summary>
        internal static SpeedLimit Create()
          {
          return new SpeedLimit();
          }

        /// <summary>
        /// Alignment and Geometry both return null when the parent holder does not refer to a
        /// SpeedTable.
        /// </summary>
        internal LinearEntity2dInPlan Alignment
          {
          get
            {
            if (null != this.SpeedTable)
              return this.SpeedTable.Alignment;
            else
              return null;
            }
          }

        internal LinearElement Geometry
          {
          get
            {
            if (null != this.SpeedTable)
              return this.SpeedTable.Geometry;
            else
              return null;
            }
          }

        internal IObjectHolder ParentHolder
          {
          get { return m_parentHolder; }
          set { m_parentHolder = value; }
          }

        internal SpeedTable SpeedTable
          {
          // The as cast yields null rather than throwing when the holder refers to another kind of
          // object or to nothing.
          get { return ParentHolder.ObjectReference as SpeedTable; }
          }

        internal IObjectHolder StartStationPointHolder
          {
          get { return m_startStationPointHolder; }
          set { m_startStationPointHolder = value; }
          }

        internal StationPoint StartStationPoint
          {
          get { return StartStationPointHolder.ObjectReference as StationPoint; }
          }

        internal IObjectHolder EndStationPointHolder
          {
          get { return m_endStationPointHolder; }
          set { m_endStationPointHolder = value; }
          }

        internal StationPoint EndStationPoint
          {
          get { return EndStationPointHolder.ObjectReference as StationPoint; }
          }

        /// <summary>
        /// Falls back to 0.0 when no start point is held, which cannot be told apart from a limit
        /// that really starts at station 0.
        /// </summary>
        public double StartStation
        {
          get
          {
            if (null != StartStationPoint)
              return StartStationPoint.Station;
            else
              return 0.0;
          }
        }

        public double EndStation
        {
          get
          {
            if (null != EndStationPoint)
              return EndStationPoint.Station;
            else
              return 0.0;
          }
        }

        public double Speed
          {
          get { return m_speed; }
          set { m_speed = value; }
          }

        public double Acceleration
        {
          get { return m_acceleration; }
          set { m_acceleration = value; }
        }

        public OptionEntry<Location> LocationOption
          {
          get { return m_limitLocationOption; }
          set { m_limitLocationOption = value; }
          }

        /// <summary>
        /// Does nothing when no start station point exists; otherwise the update is handed to
        /// StationPointHelper.SetStation with the given geometry.
        /// </summary>
        public void SetStartStation(double station, LinearElement geometry)
          {
          if (null != StartStationPoint)
            StationPointHelper.SetStation(StartStationPoint, station, geometry);
          }

        public void SetEndStation(double station, LinearElement geometry)
          {
          if (null != EndStationPoint)
            StationPointHelper.SetStation(EndStationPoint, station, geometry);
          }

        /// <summary>
        /// Uses the parent table's geometry, which is null when no parent SpeedTable is held.
        /// </summary>
        public void SetStartStation(double station)
          {
          this.SetStartStation(station, this.Geometry);
          }

        public void SetEndStation(double station)
          {
          this.SetEndStation(station, this.Geometry);
          }

        #region fields and properties

        private IObjectHolder m_parentHolder = new ObjectHolder();
        private IObjectHolder m_startStationPointHolder = new ObjectHolder();
        private IObjectHolder m_endStationPointHolder = new ObjectHolder();
        private double m_speed;
        private double m_acceleration = 0.8;
        private OptionEntry<Location> m_limitLocationOption = new OptionEntry<Location>(Location.Mid);

        #endregion
        #endregion
        }
    }
