using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Formatting;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Represents the scalable mesh geometry stored in a <see cref="TerrainModel"/>. 
    /// </summary>
    public sealed class ScalableMeshEntity : SurfaceEntity
    {
        #region private fields
        /// <summary>
        /// Holder for the owning 3D space. It starts empty and is replaced only through
        /// ThreeDSpaceHolder.
        /// </summary>
        private Bentley.RalmeNo.Objects.IObjectHolder m_threedSpace = new ObjectHolder();
        private ScalableMeshElementProxy m_geometryProxy;
        #endregion
        #region Constructors
        private ScalableMeshEntity()
            : base(false) { }

        /// <summary>
        /// Creates an instance of the <see cref="ScalableMeshEntity"/>.
        /// </summary>
        /// <returns></returns>
        internal static ScalableMeshEntity Create()
        {
            return new ScalableMeshEntity();
        }

        /// <summary>
        /// Disposes unmanaged resources inside this <see cref="ScalableMeshEntity"/>
        /// </summary>
        internal void Dispose()
        {
            // Dispose can run before any proxy has been assigned, so a missing proxy is skipped.
            if (m_geometryProxy != null)
            {
                m_geometryProxy.Dispose();
            }
        }
        #endregion
        #region overridden _SurfaceEntity
        /// <summary>
        /// Returns the type of application feature definition that specifies the feature definition of which this is a model. 
        /// Superclasses can override this method if they have a more specific application feature definition type.
        /// </summary>
        public override Type ApplicationFeatureDefinitionType
        {
            // Feature definitions for this entity are looked up as MeshObjectSettings.
            get { return typeof(MeshObjectSettings); }
        }

        /// <summary>
        /// Gets the name of the entity
        /// </summary>
        /// <returns></returns>
        protected override string GetName()
        {
            // ScalableMesh reads through the proxy. When the proxy yields no element, the base
            // name is used instead.
            if (ScalableMesh != null)
            {
                return ScalableMesh.Name;
            }
            else
            {
                return base.GetName();
            }
        }

        /// <summary>
        /// See RalmeNo documentation
        /// </summary>
        /// <param name="transform"></param>
        public override void Transform(DTransform3d transform)
        {
        } 
        #endregion
        #region _SurfaceEntity
        /// <summary>
        /// Returns a clone of an existing <see cref="SurfaceEntity"/>.
        /// </summary>
        /// <returns>
        /// A <see cref="SurfaceEntity"/>.
        /// </returns>
        public override SurfaceEntity Clone()
        {
            return null;
        }
        #endregion
        #region SurfaceElement
        /// <summary>
        /// Gets the simplified surface this
        /// <see cref="ScalableMeshEntity"/> maps to
        /// </summary>
        public override SurfaceElement SurfaceElement
        {
            get
            {
                return ScalableMesh;
            }
        }
        #endregion
        #region ScalableMeshEntity
        /// <summary>
        /// True if IsTerrain is set to true on the
        /// <see cref="ScalableMeshElement"/>
        /// </summary>
        public bool IsTerrain
        {
            get
            {
                // Stays false when the proxy yields no element.
                bool isTerrain = false;

                if (ScalableMesh != null)
                {
                    isTerrain = ScalableMesh.IsTerrain;
                }

                return isTerrain;
            }
        }

        /// <summary>
        /// Gets the scalableMeshElement
        /// </summary>
        public ScalableMeshElement ScalableMesh
        {
            // Reads through m_geometryProxy, so AssignGeometryProxy has to run before this is
            // used.
            get { return m_geometryProxy.GetGeometry(); }
            
        }
        /// <summary>
        /// Swaps in a new geometry proxy. The old proxy is not disposed here.
        /// </summary>
        internal void AssignGeometryProxy(ScalableMeshElementProxy geometryProxy)
        {
            if (m_geometryProxy != null)
            {
                // The new proxy copies info from the old one before the field is overwritten;
                // reversing these two steps would lose that info.
                geometryProxy.TakeInfoFrom(m_geometryProxy);
            }
            m_geometryProxy = geometryProxy;
        }

        internal ScalableMeshElementProxy ScalableMeshElementProxy
        {
            get
            {
                return m_geometryProxy;
            }
        }

        internal override IncrementalSurfaceClipper GetSurfaceClipper()
        {
            return null;
        }

        /// <summary>
        /// See base class method doc.
        /// </summary>
        /// <returns></returns>
        public override List<LinearEntity> GetBoundaries()
        {
            throw new NotSupportedException();
        }

        internal override void DoNotInheritFromSurfaceEntityInAnOutsideAssembly()
        {
            throw new NotSupportedException();
        }
        
        #endregion

        internal IObjectHolder ThreeDSpaceHolder
        {
            get
            {
                return m_threedSpace;
            }
            set
            {
                m_threedSpace = value;
            }
        }
    }
}
