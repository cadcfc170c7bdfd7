using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Collects points in the order they were added.
    /// </summary>
    public class PointListWithProperties : PointFeaturizedEntity
        {
        /// <summary>
        /// Holds points in insertion order; Add also ties each point to this list.
        /// </summary>
        private ArrayListWithProperties m_pointList = new ArrayListWithProperties();

        #region Constructors
        private PointListWithProperties() : base(false)
            {
            }

        /// <summary>
        /// Used primarily in deserialization
        /// </summary>
        /// <param name="assignNewSyncId"></param>
        protected internal PointListWithProperties(bool assignNewSyncId) : base(assignNewSyncId)
            {
            }

        /// <summary>
        /// Owns a new sync id, unlike the parameterless constructor.
        /// </summary>
        private PointListWithProperties(IEnumerable<PointEntity2d> pointEntities) : base(true)
            {
            foreach (PointEntity2d point in pointEntities)
                {
                Add(point);
                }
            }
        #endregion

        #region Factory Methods
        internal static PointListWithProperties Create()
            {
            return new PointListWithProperties();
            }

        internal static PointListWithProperties Create(IEnumerable<PointEntity2d> pointEntities)
            {
            return new PointListWithProperties(pointEntities);
            }
        #endregion

        /// <summary>
        /// Add a point to the list 
        /// </summary>
        /// <param name="point">The point to be added.</param>
        public void Add(PointEntity2d point)
            {
            // Every added point is forced to the normal class and made a representation of this
            // list; a null point throws here.
            point.GeometryClass = GeometryClass.Normal;
            point.SetRepresentionOf(this);
            m_pointList.Add(point);
            }

        /// <summary>
        /// Remove the item at the therein stated index
        /// </summary>
        /// <param name="index">The item´s index which shall be removed</param>
        public void RemoveAt(int index)
            {
            // Only unlinks from storage; the representation set in Add is not undone.
            m_pointList.RemoveAt(index);
            }

        public PointEntity2d GetPointEntityAt(int index)
            {
            // Returns null if the item at the index is not a PointEntity2d.
            return m_pointList[index] as PointEntity2d;
            }

        public int GetIndexOf(PointEntity2d point)
            {
            return m_pointList.IndexOf(point);
            }

        /// <summary>
        /// Removes ALL points from list
        /// </summary>
        public void Clear()
            {
            m_pointList.Clear();
            }

        /// <summary>
        /// Returns the amount of points within the list
        /// </summary>
        public int PointCount
            {
            get { return m_pointList.Count; }
            }

        internal ArrayListWithProperties PointList
            {
            get { return m_pointList; }
            // Replacing the list skips the per-point setup done in Add.
            set { m_pointList = value; }
            }

        public IEnumerable<PointEntity2d> PointEntities
            {
            get
                {
                foreach (PointEntity2d pointEntity in m_pointList)
                    {
                    yield return pointEntity;
                    }
                }
            }

        public IEnumerable<DPoint3d> Coordinates
            {
            get
                {
                foreach (PointEntity2d pointEntity in m_pointList)
                    {
                    yield return pointEntity.Coordinates;
                    }
                }
            }

        /// <summary>
        /// Empty override: transforms leave this list unchanged.
        /// </summary>
        public override void Transform(DTransform3d transform)
            {
            }
        }
    }
