using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This class represents a geometric space which is contained in a GeometricModel.  An example of
    /// a geometric space is a plan space, which is also known as the plan view of a drawing.
    /// </summary>
    public abstract class GeometricSpace : Entity
    {
        #region Private fields
        /// <summary>
        /// Null until GeometricEntityList is assigned. It is write-only, and entities are read back
        /// through GeometricEntities.
        /// </summary>
        IEnumerable m_geometricEntities = null;
        #endregion
        #region Protected constructors and methods

        /// <summary>
        /// Constructor of GeometricSpace
        /// </summary>
        protected GeometricSpace() { }

        internal IEnumerable GeometricEntityList
        {
            set
            {
                m_geometricEntities = value;
            }
        }

        #region AddEntity

        /// <summary>
        /// This method adds an entity to this geometric model.  This method sets the SpaceOwner of the 
        /// given element to this instance.
        /// </summary>
        /// <param name="element">The element to add</param>
        protected virtual void AddEntity(GeometricEntity element)
        {
            // Only sets the back-reference to this space. No collection is updated here.
            element.GeometricSpace = this;
        }

        #endregion
        #endregion

        #region Public methods

        #region GeometricModel

        /// <summary>
        /// Gets the geometric model of which this space is a part.
        /// </summary>
        public abstract GeometricModel GeometricModel { get; }

        #endregion

        #endregion

        #region Internal members

        #region GeometricEntities
        /// <summary>
        /// This method gets the collection of elements that is contained in this geometric model.
        /// </summary>
        internal virtual IEnumerable<GeometricEntity> GeometricEntities
        {
            get
            {
                // An unset list yields an empty sequence, not null.
                if(m_geometricEntities == null)
                {
                    yield break;
                }
                else
                {
                    foreach(object obj in m_geometricEntities)
                    {
                        // Items that are not GeometricEntity are skipped silently.
                        GeometricEntity entity = obj as GeometricEntity;
                        if (entity != null)
                            yield return entity;
                    }
                }
            }
        }
      
        /// <summary>
        /// This method gets all of the elements contained in this space.
        /// </summary>
        /// <typeparam name="T">The type of element listed as the owner of these entities, such as LinearEntity or LinearEntity2d</typeparam>
        public IEnumerable<T> GetGeometricEntities<T>() where T : GeometricEntity
        {
            // Lazy, so it reflects the list as it stands at enumeration time.
            foreach (GeometricEntity geometricEntity in GeometricEntities)
            {
                T entity = geometricEntity as T;
                if(entity != null)
                    yield return entity;
            }
        }
        #endregion
        #endregion
        #region Public methods

        #region CreateSlaveGraphic

        /// <summary>
        /// creates a slave graphic for this given space
        /// </summary>
        public SlaveGraphic AddNewSlaveGraphic(Entity masterEntity, int tag)
        {
            // The new slave graphic receives this space, but this method does not keep it.
            SlaveGraphic slaveGraphic = new SlaveGraphic(this, masterEntity, tag);
            return slaveGraphic;
        }
        #endregion
        #endregion

        #region Public members
        /// <summary>
        /// This property returns a GeometricSpaceType.
        /// </summary>
        public abstract GeometricSpaceType GeometricSpaceType { get; }
        #endregion
    }
}
