/*
 * Models one section of a speed table: a station along the plan alignment where a set of design
 * speeds begins and runs until the next section's station or the end of the table's geometry. The
 * constructor places a single constrained station point and fills the design speed list with five
 * identical start/end speed pairs, one per speed scheme. Neighbouring sections are found by
 * scanning the parent table's SpeedSections by station, and that lookup sets the span used by the
 * acceleration, maximum slope and interpolated speed calculations. Grades are read from the active
 * profile of the alignment.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class SpeedSection : Entity
        {
        #region Internal Implementation
        private SpeedSection() {}

        internal static SpeedSection Create()
          {
          return new SpeedSection();
          }

        /// <summary>
        /// Gives a constant speed over the section by passing the same value as start and end
        /// speed.
        /// </summary>
        internal SpeedSection(SpeedTable table, double station, LinearEntity2dInPlan reference, double designSpeed)
          : this(table, station, reference, designSpeed, designSpeed)
          {
          }

        internal SpeedSection(SpeedTable table, double station, LinearEntity2dInPlan reference, double designSpeed, double endDesignSpeed)
          {
          DistanceAlongEntry nullEntry = new DistanceAlongEntry(station);
          PlanSpace planSpace = reference?.GeometricSpace as PlanSpace;

          if (null != planSpace)
            {
            DPoint3d insertPoint = reference.BaseGeometry.GetPointAtDistanceOffset(station, 0).Coordinates;
            ConstrainedPointEntity2d constrainedPoint = null;
            if (station != 0.0)  // don't create a null station
              constrainedPoint = planSpace.CreateConstrainedPointEntity2d(int.MaxValue, table.SpeedTableRule, 
                                                                        reference, insertPoint, false,
                                                                        nullEntry.Parameter);


            // The wrapper is stored even when constrainedPoint is null at station 0, so
            // StationPoint is non-null and Station reads 0.0 through StationPoint's own fallback.
            this.StationPointHolder.ObjectReference = Bentley.RalmeNo.GeometryModel.StationPoint.Create(constrainedPoint);
            }
          // One entry here plus four from the loop gives c_MAX_SPEED_SCHEMES (5) entries, all
          // starting with the same speeds.
          this.DesignSpeedList.Add(new DesignSpeed(designSpeed, endDesignSpeed));
          for (int j = 1; j < c_MAX_SPEED_SCHEMES; ++j)
            {
            this.DesignSpeedList.Add(new DesignSpeed(designSpeed, endDesignSpeed));
            }
          }

        internal static SpeedSection Create(SpeedTable table, double station, LinearEntity2dInPlan reference, double designSpeed)
          {
          return new SpeedSection(table, station, reference, designSpeed);
          }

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

        public SpeedTable SpeedTable
          {
          get { return ParentHolder.ObjectReference as SpeedTable; }
          }

        internal IObjectHolder StationPointHolder
          {
          get { return m_stationPointHolder; }
          set { m_stationPointHolder = value; }
          }

        /// <summary>
        /// Typed as the interface, so the as cast gives null if the holder refers to an object that
        /// does not implement IConstrainedStationPoint.
        /// </summary>
        public IConstrainedStationPoint StationPoint
          {
          get { return StationPointHolder.ObjectReference as IConstrainedStationPoint; }
          }

        public double Station
          {
          get
            {
            if (null != this.StationPoint)
              return this.StationPoint.Station;
            else
              return 0.0;
            }
          }

        /// <summary>
        /// Does nothing when no station point is held; otherwise the update goes to
        /// StationPointHelper.SetStation with the given geometry.
        /// </summary>
        public void SetStation(double station, LinearElement geometry)
          {
          if (null != this.StationPoint)
            StationPointHelper.SetStation(this.StationPoint, station, geometry);
          }

        public void SetStation(double station)
          {
          this.SetStation(station, this.Geometry);
          }

        #region fields
        const int c_MAX_SPEED_SCHEMES = 5;

        private IObjectHolder m_parentHolder = new ObjectHolder();
        private IObjectHolder m_stationPointHolder = new ObjectHolder();
        /// <summary>
        /// Untyped list: readers cast each entry to DesignSpeed and skip it or return null when it
        /// is something else.
        /// </summary>
        private System.Collections.IList m_DesignSpeedListHolder = new System.Collections.ArrayList();

        /// <summary>
        /// Equal to 1/3.6, the km/h to m/s factor, so dividing by it multiplies a speed by 3.6.
        /// </summary>
        public const double kmph_to_mps = 0.2777777777777778;
        string m_description = string.Empty;
        #endregion

        internal System.Collections.IList DesignSpeedList
          {
          get { return m_DesignSpeedListHolder; }
          set { m_DesignSpeedListHolder = value; }
          }

        /// <summary>
        /// Yields only entries that are DesignSpeed objects, so it can yield fewer items than
        /// DesignSpeedCount, which counts every list entry.
        /// </summary>
        public IEnumerable<DesignSpeed> DesignSpeeds
          {
          get { foreach (var item in DesignSpeedList)
              {
              var designSpeed = item as DesignSpeed;
              if (designSpeed != null)
                  yield return designSpeed;
              }
          }
          }

        /// <summary>
        /// Returns null for an index at or past the end of the list, or for an entry that is not a
        /// DesignSpeed.
        /// </summary>
        public DesignSpeed GetDesignSpeedAt(int index)
          {
          if (index < m_DesignSpeedListHolder.Count)
            return m_DesignSpeedListHolder[index] as DesignSpeed;
          else
            return null;
          }

        public int DesignSpeedCount
          {
          get { return m_DesignSpeedListHolder.Count; }
          }

        /// <summary>
        /// Calculates the acceleration.
        /// </summary>
        /// <returns>The acceleration to be used to move between speeds</returns>
        public double GetAcceleration()
        {
          // Uses only scheme 0. The section length runs from this station to the next section,
          // else to the end of the table's geometry, else to 0; a length of 0 or less leaves the
          // result at 0.
          double acceleration = 0;

          var sp = GetDesignSpeedAt(0);
          if(sp != null)
          {
          // Both speeds are multiplied by 3.6, and dividing by 25.92 (2 × 3.6²) cancels that, so
          // the result is |End² − Start²| / (2 × length) in the stored units. Example: Start 10,
          // End 20, section from 100 to 250 gives (72² − 36²) / (25.92 × 150) = 3888 / 3888 = 1.0.
          var speedBefore = sp.End / kmph_to_mps;
          var speedAfter = sp.Start / kmph_to_mps;
          var startStation = Station;
          double endStation = 0;
          var nextSection = GetNextSection();
          if(GetNextSection() != null)
            endStation = nextSection.Station;
          else if(this.Geometry != null)
            endStation = this.Geometry.Length;
          if(endStation - startStation > 0)
            acceleration = Math.Abs((speedBefore * speedBefore - speedAfter * speedAfter) / (25.92 * (endStation - startStation)));
          }
          return acceleration;
        }

        /// <summary>
        /// Returns the profile grade at this station as tangent Y over tangent X, so a tangent of
        /// (1, 0.02) gives 0.02. A missing alignment, active profile, profile geometry, station
        /// point or point, or a tangent whose X is 0, gives 0.
        /// </summary>
        public double GetSlope()
          {
          if (null != this.Alignment)
            {
            if (this.Alignment.ActiveProfileEntity is ProfileEntity activeProfile)
              {
              if (null != activeProfile.Geometry)
                {
                if (null != this.StationPoint)
                  {
                  LinearPoint point = activeProfile.Geometry.GetPointAtDistanceOffset(this.Station, 0);
                  if (point != null)
                    if (0 != point.TangentVector.X)
                      return point.TangentVector.Y / point.TangentVector.X;
                  }
                }
              }
            }
          return 0;
        }

        /// <summary>
        /// Calculates the maximum slope of the profile between two sections
        /// </summary>
        /// <returns>Maximum slope between sections</returns>
        public double GetMaxSlope()
        {
          // Both grades start at 0, so a profile that only rises leaves the down grade at 0 and
          // the reverse, and a missing profile returns 0.
          var maxUpGrade = 0.0;
          var maxDownGrade = 0.0;
          if (null != this.Alignment)
          {
            if (this.Alignment.ActiveProfileEntity is ProfileEntity activeProfile)
            {
              if (null != activeProfile.Geometry)
              {
                if (null != this.StationPoint)
                {
                  var startStation = this.Station;
                  // The span ends at the alignment's end unless a later section exists, in which
                  // case it stops at that section's station.
                  var endStation = this.Alignment.Geometry.EndPoint.DistanceAlong;
                  var nextSection = GetNextSection();
                  if (nextSection != null)
                    endStation = nextSection.Station;
                  
                  var geometry = activeProfile.Geometry.GetPartialByDistances(startStation, endStation);
                  if (geometry != null)
                  {
                    // Strokes the partial profile into points and takes each chord between
                    // neighbouring points as its rise in Y over its run in X.
                    var pts = geometry.StrokeByChord(Helpers.DefaultProfileStroking);
                    if (pts != null)
                    {
                      if (pts.Count > 1)
                      {
                        for (int i = 0; i < pts.Count - 1; i++)
                        {
                          var dist = pts[i + 1].Coordinates.X - pts[i].Coordinates.X;
                          var m = (pts[i + 1].Coordinates.Y - pts[i].Coordinates.Y) / dist;
                          if (m > 0 && m > maxUpGrade)
                            maxUpGrade = m;
                          if (m < 0 && m < maxDownGrade)
                            maxDownGrade = m;
                        }
                      }
                    }
                  }
                }
              }
            }
          }
          // Returns the steeper grade with its sign, and on equal magnitudes the down grade wins.
          // Example: chords of 0.03 and −0.05 give −0.05.
          if (maxUpGrade > Math.Abs(maxDownGrade))
            return maxUpGrade;
          else
            return maxDownGrade;
        }

        /// <summary>
        /// Interpolates linearly between the scheme's start and end speed from this station to the
        /// next section's station or the table geometry's length. Example: section at 100, next at
        /// 300, Start 60, End 80, station 150 gives factor 0.25 and speed 65. A station outside
        /// that span gives a factor outside 0 to 1 and so an extrapolated speed. Returns 0.0
        /// without a table or table geometry, for an index past the list, or for an entry that is
        /// not a DesignSpeed.
        /// </summary>
        public double DesignSpeedAtStation(double station, SpeedSection nextSection, int speedSchemeIndex)
          {
          if ((null != this.SpeedTable) && (speedSchemeIndex < DesignSpeedList.Count))
            {
            DesignSpeed ds = DesignSpeedList[speedSchemeIndex] as DesignSpeed;
            if (null != ds)
              {
              if (null != this.SpeedTable?.Geometry)
                {
                double endStation = (nextSection != null) ? nextSection.Station : this.SpeedTable.Geometry.Length;
                double length = endStation - Station;
                double factor = (station - Station) / length;

                return ds.Start + factor * (ds.End - ds.Start);
                }
              }
            }
          return 0.0;
          }

        /// <summary>
        /// Returns the first section, in the table's enumeration order, whose station is greater
        /// than this one; sections at the same station are skipped, and null means none is later or
        /// there is no parent table.
        /// </summary>
        public SpeedSection GetNextSection()
          {
          var table = this.SpeedTable;
          if (null != table)
            {
            var station = Station;
            foreach (SpeedSection section in table.SpeedSections)
              {
              if (section.Station > station)
                return section;
              }
            }

          return null;
          }

        /// <summary>
        /// Scans every section and keeps the last one, in enumeration order, whose station is less
        /// than this one, excluding this instance; null when none qualifies.
        /// </summary>
        public SpeedSection GetPreviousSection()
          {
          SpeedSection prevSection = null;

          var table = this.SpeedTable;
          if (null != table)
          {
            var station = Station;
            foreach (SpeedSection section in table.SpeedSections)
            {
              if(section != this)
              if (section.Station < station)
                prevSection = section;
            }
          }

          return prevSection;
          }

        public string Description
          {
          get { return m_description; }
          set { m_description = value; }
          }
        #endregion
        }
    }
