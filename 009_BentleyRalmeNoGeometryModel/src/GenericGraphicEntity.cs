/*
 * Holds a generic graphic's geometry inside a proxy object, and the entity reads and writes
 * geometry only through that proxy. The subclassing constructor and AssignGeometry store clones of
 * incoming elements, while AssignGeometryNoClone stores the given instance. AssignGeometryProxy
 * swaps in a new proxy after letting it take info from the current one. Graphic, Transform and the
 * geometry-assigning methods all dereference the proxy, so an entity from the parameterless Create
 * or the bool constructor needs AssignGeometryProxy first. Two counters record touches and can be
 * read or reset internally.
 */
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;

using System;
using Bentley.GeometryNET;


namespace Bentley.RalmeNo.GeometryModel
{
    public class GenericGraphicEntity : GeometricEntity
    {
        private GenericGraphicElementProxy m_geometryProxy = null;          // This holds the component/pure data version of our geometry

            


        /// <summary>
        /// Protected constructor to allow subclassing.
        /// </summary>
        /// <param name="graphic"></param>
        protected GenericGraphicEntity(GenericGeometricElement graphic)
            : base(true)
        {
            // Cloning the input means the new entity does not share the caller's element instance.
            m_geometryProxy = new GenericGraphicElementProxy(graphic.Clone());
        }

        /// <summary>
        /// Default creation/persistence constructor. No initial or default geometry0. SyncId is not generated.
        /// </summary>
        private GenericGraphicEntity()
            : base(false)
        {
        }


        /// <summary>
        /// Creation/Persistence constructor. 
        /// </summary>
        /// <param name="assignNewSyncId">if true, a new SyncId is generated for this entity.</param>
        protected GenericGraphicEntity(bool assignNewSyncId)
           : base(assignNewSyncId)
        {
        }

        internal static GenericGraphicEntity Create()
        {
            // This route leaves the proxy null until AssignGeometryProxy supplies one.
            return new GenericGraphicEntity();
        }

        internal static GenericGraphicEntity Create(GenericGeometricElement data)
        {
            return new GenericGraphicEntity(data);
        }

        internal void Dispose()
        {
            // The proxy is disposed but the field keeps its reference.
            if (m_geometryProxy != null)
            {
                m_geometryProxy.Dispose();
            }
        }

        /// <summary>
        /// Increments only, never decremented here. The internal TouchCount setter is the way to
        /// reset it.
        /// </summary>
        private int m_touchCount = 0;
        public void Touch()
        {
            m_touchCount += 1;
        }

        /// <summary>
        /// A separate counter from m_touchCount, so persistence-only touches can be told apart from
        /// ordinary ones.
        /// </summary>
        private int m_touchForPersistenceOnlyCount = 0;
        internal void TouchForPersistenceOnly()
        {
            m_touchForPersistenceOnlyCount += 1;
        }

        internal int TouchCount
        {
            get
            {
                return m_touchCount;
            }
            set
            {
                m_touchCount = value;
            }
        }

        internal int TouchForPersistenceOnlyCount
        {
            get
            {
                return m_touchForPersistenceOnlyCount;
            }
            set
            {
                m_touchForPersistenceOnlyCount = value;
            }
        }


        /// <summary>
        /// The element is cloned, so later edits to the caller's instance do not reach the proxy.
        /// </summary>
        public void AssignGeometry(GenericGeometricElement graphic)
        {
            this.AssignGeometryNoClone(graphic.Clone());
        }

        internal void AssignGeometryNoClone(GenericGeometricElement graphic)
        {
            // Skips the clone, so the proxy is given the very instance the caller passed.
            m_geometryProxy.SetGeometry(graphic);
        }

        internal void AssignGeometryProxy(GenericGraphicElementProxy geometryProxy)
        {
            if (m_geometryProxy != null)
            {
                // The incoming proxy copies info from the current one before it is replaced. On
                // the first assignment there is nothing to copy.
                geometryProxy.TakeInfoFrom (m_geometryProxy);
            }
            m_geometryProxy = geometryProxy;
        }

      

        /// <summary>
        /// Transform the entity.
        /// </summary>
        /// <param name="transform"></param>
        public override void Transform(DTransform3d transform)
        {
            // The transform is not applied in place: Transform returns an element, and that result
            // is written back through SetGeometry.
            var data = m_geometryProxy.GetGeometry();
            m_geometryProxy.SetGeometry(data.Transform(transform));
        }

      

        public override Type ApplicationFeatureDefinitionType
        {
            get { return typeof(Bentley.RalmeNo.GeometryModel.ContentManagement.GenericGraphicsObjectSettings); }
        }

        

        public GenericGeometricElement Graphic
        {
            get
            {
                 // Returns whatever the proxy currently holds, without cloning.
                 return m_geometryProxy.GetGeometry();
            }
        }

        internal GenericGraphicElementProxy GraphicElementProxy
        {
            get
            {
                return m_geometryProxy;
            }
        }
    }
}
