using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Defines the entity to manage a list of key station points for an Alignment/CompoundGeomtry.
    /// </summary>
    public sealed class KeyStationListEntity : NamedEntityEmbedded
    {
        /// <summary>
        /// Counts calls to Touch; the setter can also reset it directly.
        /// </summary>
        private int m_touchCount = 0;
        /// <summary>
        /// Untyped list; entries that are not KeyStationPoint are kept here but skipped by
        /// KeyStationPoints.
        /// </summary>
        private IList m_keyStationPointListHolder = new ArrayList();

        /// <summary>
        /// Internal constructor.
        /// </summary>
        internal KeyStationListEntity() { }

        /// <summary>
        /// Create a new key station list entity.
        /// </summary>
        /// <returns></returns>
        internal static KeyStationListEntity Create()
        {
            return new KeyStationListEntity();
        }

        /// <summary>
        /// Returns the driving key station list rule.
        /// </summary>
        public KeyStationListRule KeyStationListRule
        {
            get { return DrivingRule as KeyStationListRule; }
        }
        /// <summary>
        /// The driving linear entity for this key station list.
        /// </summary>
        public LinearEntity2dInPlan Alignment { get { return KeyStationListRule?.Alignment; } }   // will return null if KeyStationListRule is null
        /// <summary>
        /// The driving linear element geometry for this key station list.
        /// </summary>
        public Bentley.RalmeNo.LinearGeometry.LinearElement Geometry { get { return KeyStationListRule?.Geometry; } }    // will return null if KeyStationListRule is null

        /// <summary>
        /// The list of key station points.
        /// </summary>
        internal IList KeyStationPointList
        {
            get { return m_keyStationPointListHolder; }
            set { m_keyStationPointListHolder = value; }
        }

        /// <summary>
        /// The list of key station points (user view).
        /// </summary>
        public IList<KeyStationPoint> KeyStationPoints
        {
            get
            {
                List<KeyStationPoint> keyStationPts = new List<KeyStationPoint>();
                // Builds a fresh sorted copy on every read, so adding to the returned list does
                // not change the stored list.
                foreach (object item in this.KeyStationPointList)
                {
                    KeyStationPoint peg = item as KeyStationPoint;
                    // Points whose EntityID contains "DELETED_INSTANCE" stay in the stored list
                    // but are hidden from this view.
                    if ((peg != null) && (!peg.EntityID.Contains("DELETED_INSTANCE")))
                        keyStationPts.Add(peg);
                }

                // List.Sort is not stable, so points with equal stations may come back in any
                // order.
                keyStationPts.Sort(CompareKeyStations);
                return keyStationPts;
            }
        }

        /// <summary>
        /// Get/Set Touch Count of this Key Station List
        /// </summary>
        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        }

        /// <summary>
        /// Increment the touch count of this key station list.
        /// </summary>
        internal void Touch()
        {
            m_touchCount++;
        }

        #region private methods

        /// <summary>
        /// Orders by station only; offset and coordinates do not affect the order.
        /// </summary>
        private static int CompareKeyStations(KeyStationPoint p1, KeyStationPoint p2)
        {
            if (p1.Station < p2.Station)
                return -1;
            if (p1.Station > p2.Station)
                return 1;
            return 0;
        }

        private bool FindKeyStationInList(KeyStationPoint keyStation)
        {
            // Recomputes each existing point first, so the comparison uses values for the current
            // alignment geometry.
            foreach (KeyStationPoint kp in KeyStationPoints)
            {
                ComputeKeyStationPoint(kp);

                // check if there is an existing KeyStation:
                if (BCMath.DoublesNearEqual(kp.Station, keyStation.Station, 0.001) &&
                    BCMath.DoublesNearEqual(kp.Offset, keyStation.Offset, 0.001) &&
                    BCMath.DoublesNearEqual(kp.Northing, keyStation.Northing, 0.001) &&
                    BCMath.DoublesNearEqual(kp.Easting, keyStation.Easting, 0.001))
                {
                    return true;
                }
            }
            return false;
        }

        #endregion


        #region public methods

        /// <summary>
        /// Compute values for all station points in this class.
        /// </summary>
        public void ComputeList()
        {
            // Unlike KeyStationPoints, this iterates the raw list with a typed foreach, so a
            // non-KeyStationPoint entry throws InvalidCastException.
            foreach (KeyStationPoint peg in this.KeyStationPointList)
            {
                ComputeKeyStationPoint(peg);
            }
        }

        /// <summary>
        /// Compute coordinates of passed in peg point located on this alignment.
        /// </summary>
        /// <param name="point">Point whose coordinates to compute.</param>
        public void ComputeKeyStationPoint(KeyStationPoint point)
        {
            // Geometry comes from the driving rule and is null when there is none, so this throws
            // NullReferenceException without a rule.
            LinearPoint linPt;

            // For NorthingEasting, X/Y hold easting/northing and station/offset come from
            // projecting onto the alignment; otherwise X/Y hold station/offset and the coordinates
            // are derived.
            if (point.Method == KeyStationPoint.KeyStationMethod.NorthingEasting)
            {
                // The point is built with X = easting and Y = northing.
                linPt = this.Geometry.ProjectPointOnPerpendicular(new DPoint3d(point.PointXorStation, point.PointYorOffset));
                point.Station = linPt.DistanceAlong;
                point.Offset = linPt.Offset;
                point.Northing = point.PointYorOffset;
                point.Easting = point.PointXorStation;
            }
            else
            {
                linPt = this.Geometry.GetPointAtDistanceOffset(point.PointXorStation, point.PointYorOffset);
                point.Northing = linPt.Coordinates.Y;
                point.Easting = linPt.Coordinates.X;
                point.Station = point.PointXorStation;
                point.Offset = point.PointYorOffset;
            }
        }

        /// <summary>
        /// Add a new key station, we create a new one if there is none that have the same values.
        /// </summary>
        /// <param name="pointValueX">Pass the station if method = Station, pass the easting if method = NorthingEasting</param>
        /// <param name="pointValueY">Pass the offset if method = Station, pass the northing if method = NorthingEasting</param>
        /// <param name="description">The description of the kay station point</param>
        /// <param name="method">The method = StationOffset or NorthingEasting</param>
        public void AddKeyStation(double pointValueX, double pointValueY, string description, KeyStationPoint.KeyStationMethod method)
        {
            // Computed before the duplicate check so both sides compare derived station, offset
            // and coordinates.
            KeyStationPoint keyStation = new KeyStationPoint(pointValueX, pointValueY, description, method);
            ComputeKeyStationPoint(keyStation);

            // A near-duplicate is silently dropped; the caller is not told whether a point was
            // added.
            if (!FindKeyStationInList(keyStation))
                KeyStationPointList.Add(keyStation);
        }

        /// <summary>
        /// Remove a key station from the list.
        /// </summary>
        /// <param name="point"></param>
        public void RemoveKeyStation(KeyStationPoint point)
        {
            // check if it is in the list:
            if (KeyStationPointList.Contains(point))
                KeyStationPointList.Remove(point);
        }

        #endregion
    }

    /// <summary>
    /// Name set holding key station list entities.
    /// </summary>
    public class KeyStationListNameSet : NamedEntitySetEmbedding
    {
        /// <summary>
        /// Public constructor to instantiate this read-write custom name set.
        /// </summary>
        public KeyStationListNameSet() { }

        /// <summary>
        /// Create a new key station list name set.
        /// </summary>
        /// <returns></returns>
        internal static KeyStationListNameSet Create()
        {
            return new KeyStationListNameSet();
        }

        /// <summary>
        /// Add a new key station list to this name set.
        /// </summary>
        /// <param name="name">Name of the new key station list.</param>
        /// <returns>The new key station list entity.</returns>
        public KeyStationListEntity Add(string name)
        {
            // The name set creates the entity through the factory; the cast gives null if it
            // yields another type.
            return Add(name, new KeyStationListFactory()) as KeyStationListEntity;
        }


        public IEnumerable<KeyStationListEntity> KeyStationLists
        {
            get
            {
                // Casts every member; a member of another type throws InvalidCastException.
                foreach (KeyStationListEntity ksl in this)
                {
                    yield return ksl;
                }
            }
        }



        /// <summary>
        /// Get the key station list entity from the name set.
        /// </summary>
        /// <param name="name">Name of the key station list to retrieve.</param>
        /// <returns>The key station entity; and null if not found.</returns>
        public KeyStationListEntity GetByName(string name)
        {
            return Get(name) as KeyStationListEntity;
        }


        #region Private Factory Classes

        /// <summary>
        /// Private class to construct a KeyStationList into a name set..
        /// </summary>
        private class KeyStationListFactory : INamedEntityFactory
        {
            /// <summary>
            /// Create a new key station list entity.
            /// </summary>
            /// <returns></returns>
            public INamedEntity CreateEntity()
            {
                return KeyStationListEntity.Create();
            }

            string INamedEntityFactory.Suffix
            {
                // A null suffix leaves entity naming entirely to the name set.
                get { return null; }
            }
        }

        #endregion Private Factory Classes
    }

}
