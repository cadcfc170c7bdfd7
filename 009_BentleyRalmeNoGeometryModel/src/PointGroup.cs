using Bentley.RalmeNo.Objects;
using System;
using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// A group of PointEntity's as defined by COGO.
    /// </summary>
    public sealed class PointGroup : PointFeaturizedEntity
        {
        private IList m_pointList = new ArrayList();
        private IList m_dtmPropertiesLink = new ArrayList();

        #region Constructors
            private PointGroup()
            : base(false)
        {

        }

        private PointGroup(bool assignNewSyncId)
            : base(assignNewSyncId)
        {

        }

        internal static PointGroup Create()
        {
            return new PointGroup();
        }
        /// <summary>
        /// Initializes a point group object from a collection of PointEntity objects.
        /// </summary>
        /// <param name="pointEntities">Collection of initial point entities.
        /// object.
        /// </param>
        private PointGroup(IEnumerable<PointEntity3d> pointEntities) :
            base(true)
            {
            Add(pointEntities);
            }

        internal static PointGroup Create(IEnumerable<PointEntity3d> pointEntities)
        {
            return new PointGroup(pointEntities);
        }
        #endregion

        /// <summary>
        /// Adds a collection of point entities to this group.
        /// </summary>
        /// <param name="points">The collection of point entities to add.</param>
        public void Add(IEnumerable<PointEntity3d> points)
            {
            foreach (PointEntity3d point in points)
                {
                Add(point);
                }
            }

        /// <summary>
        /// Adds a point entity to this group.
        /// </summary>
        /// <param name="point">The point entity to add.</param>
        public void Add(PointEntity3d point)
            {
            // Adding a point resets its geometry class to Normal. Duplicates are not checked, so
            // the same point can be added more than once.
            point.GeometryClass = GeometryClass.Normal;

            m_pointList.Add(point);
            }

        /// <summary>
        /// Removes a collection of point entities from this group.
        /// </summary>
        /// <param name="points">The collection of point entities to remove.</param>
        public void Remove(IEnumerable<PointEntity3d> points)
            {
            foreach (PointEntity3d point in points)
                {
                Remove(point);
                }
            }

        /// <summary>
        /// Removes a point entity from this group.
        /// </summary>
        /// <param name="point">The point entitiy to remove.</param>
        public void Remove(PointEntity3d point)
            {
            // Removing a point that is not in the group does nothing. ArrayList.Remove takes out
            // only the first match, so a duplicate stays in the group.
            if (m_pointList.Contains(point))
                    {
                    m_pointList.Remove(point);
                    }
            }

        /// <summary>
        /// Number of points in the point group.
        /// </summary>
        public int NumberOfPoints
            {
            // Counts the raw list, so null entries are included even though PointEntities and
            // Coordinates skip them.
            get { return m_pointList.Count; }
            }

        /// <summary>
        /// This returns the live list, so changes through it skip the GeometryClass reset done in
        /// Add.
        /// </summary>
        public IList PointList
            {
            get { return m_pointList; }
            internal set { m_pointList = value; }
            }

        /// <summary>
        /// Initialize and get the point entities
        /// </summary>
        public IEnumerable<PointEntity3d> PointEntities
            {
            get
                {
                // Null entries that may be in the raw list are skipped; the cast throws if an
                // entry is not a PointEntity3d.
                foreach (PointEntity3d entity in m_pointList)
                    {
                    if (entity != null)
                        yield return entity;
                    }
                }
            }

        /// <summary>
        /// Point coordinates
        /// </summary>
        public IEnumerable<Bentley.GeometryNET.DPoint3d> Coordinates
            {
            get
                {
                foreach (PointEntity3d entity in m_pointList)
                    {
                    if (entity != null)
                        {
                        Bentley.GeometryNET.DPoint3d coordinates = entity.Coordinates;
                        yield return coordinates;
                        }
                    }
                }
            }

        #region Transforming methods

        /// <summary>
        /// Transforms the entity in place.
        /// </summary>
        /// <param name="transform"></param>
        public override void Transform(Bentley.GeometryNET.DTransform3d transform)
            {
            }

        #endregion

        internal IList DTMPropertiesLink
            {
            get { return m_dtmPropertiesLink; }
            set { m_dtmPropertiesLink = value;}
            }
        }

}
