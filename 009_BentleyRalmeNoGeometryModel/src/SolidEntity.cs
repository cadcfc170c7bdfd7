using Bentley.Exceptions;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.DomainModel;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Application;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using System.Collections.Generic;

using DgnFile = Bentley.DgnPlatformNET.DgnFile;
using Bentley.DgnPlatformNET.Elements;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Objects.Data;
using System;
using Bentley.RalmeNo.Formatting.Constraints;

namespace Bentley.RalmeNo.GeometryModel
{    
    /// <summary>
    /// Represents a 3d solid element.
    /// </summary>
    public sealed class SolidEntity : GeometricEntity
    {
        #region Member variables

        /// <summary>
        /// Reference to our underlying Smart Solid Element - calls it to do work
        /// </summary>        
        private SolidElementProxy m_geometryProxy;

        /// <summary>
        /// Number semantic changes made to this object - used to determine when to flush with serialization
        /// </summary>
        private int m_touchCount;

        /// <summary>
        /// Specifies if a persistence dialog needs to be shown at the next save
        /// </summary>
        private int m_touchForPersistenceOnlyCount;

        /// <summary>
        /// Private Constructor.
        /// </summary>
        private SolidEntity(Bentley.RalmeNo.Geometry.SolidElement solid) : base(true)
        {
            // The solid passed in is cloned, so the caller's instance is not shared with this
            // entity.
            this.m_geometryProxy = new LightSolidElementHolder(solid.Clone());
        }

        /// <summary>
        /// Private Ctor.
        /// </summary>
        private SolidEntity() : base(false)
        {
        }

        /// <summary>
        /// Copy Ctor.
        /// </summary>
        private SolidEntity(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
        }

        /// <summary>
        /// XFunction entry point - Ctor.
        /// </summary>
        internal static SolidEntity Create()
        {
            return new SolidEntity();
        }


        /// <summary>
        /// Called when the owning namespace is unloaded
        /// </summary>
        internal void Dispose()
        {
            // A null proxy, as on the parameterless construction path, is skipped.
            if (m_geometryProxy != null) 
            {
                m_geometryProxy.Dispose();
            }
        }
        #endregion Member variables

        /// <summary>
        /// Tells us that the semantics of this entity changed.
        /// </summary>
        public void Touch()
        {
            // This counter only grows here; the internal setters are the only way to reset it.
            m_touchCount++;
        }

        /// <summary>
        /// Request to check our dialog for persistence handling if the rest of the object should change.
        /// </summary>
        internal void TouchForPersistenceOnly()
        {
            m_touchForPersistenceOnlyCount++;
        }

        /// <summary>
        /// Gets number semantic changes made to this object - used to determine when to flush with serialization
        /// </summary>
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

        /// <summary>
        /// Gets number semantic changes made to check our owner for persistence
        /// </summary>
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
        /// Assign a new Surface (only Shape types but satisfies all modifications which may be 3DSurface, NetSurface or Shape)
        /// </summary>
        /// <param name="solid"></param>
        public void AssignGeometry(Bentley.RalmeNo.Geometry.SolidElement solid)
        {
            // The caller's solid is cloned before it is stored; the NoClone variant stores the
            // given instance as is.
            AssignGeometryNoClone(solid.Clone());
        }

        internal void AssignGeometryNoClone(Bentley.RalmeNo.Geometry.SolidElement solid)
        {
            // Throws when no proxy has been assigned yet.
            m_geometryProxy.SetGeometry(solid);
        }

        /// <summary>
        /// Internal method
        /// </summary>
        internal void AssignGeometryProxy(SolidElementProxy geometryProxy)
        {
            // Information from the current proxy is carried over before it is replaced; on the
            // first assignment there is nothing to carry over.
            if (m_geometryProxy != null)
            {
                geometryProxy.TakeInfoFrom(m_geometryProxy);
            }
            m_geometryProxy = geometryProxy;
        }

        /// <summary>
        /// Implementation of Entity.Transform - Call this function to transform (rotate, scale X, Y, or Z, or translate)
        /// the surface without transforming the anchor points and other derived points.
        /// </summary>
        /// <param name="transform"></param>
        public override void Transform(DTransform3d transform)
        {
            // The transform returns a new solid, and it only takes effect once that result is
            // written back to the proxy.
            Bentley.RalmeNo.Geometry.SolidElement surface = m_geometryProxy.GetGeometry();
            surface = surface.Transform(transform);
            m_geometryProxy.SetGeometry(surface);
        }

        /// <summary>
        /// Gets the geometry surface of this shape (only Shape geometry supported for now, but this property works for 3DSurface, NetSurface or Shape)
        /// </summary>
        public Bentley.RalmeNo.Geometry.SolidElement Surface
        {
            get
            {
                return m_geometryProxy.GetGeometry();
            }
        }

        /// <summary>
        /// Gets the smart feature element of the solid
        /// </summary>
        public Bentley.RalmeNo.Geometry.SolidElement GetSmartFeatureElement()
        {
            return m_geometryProxy.GetSmartFeatureElement();
        }

        /// <summary>
        /// Gets SmartSolidElementProxy - Diagnostic use only
        /// </summary>
        internal SolidElementProxy SolidElementProxy
        {
            get
            {
                return m_geometryProxy;
            }
        }

        /// <summary>
        /// Cloning is not supported; always returns null
        /// </summary>
        public SolidEntity Clone()
        {
            // Callers must handle null; no copy is ever made.
            return null;
        }

        /// <summary>
        /// Drape a collection of points to the bottom of the surface
        /// </summary>
        /// <param name="points"></param>
        /// <returns></returns>
        public IEnumerable<DPoint3d> DrapePointsBottom(IEnumerable<DPoint3d> points)
        {
            Bentley.RalmeNo.Geometry.SolidElement solid = m_geometryProxy.GetGeometry();
            if (solid != null)
                return solid.DrapePointsBottom(points);
            else
            {
                // With no geometry this returns an empty sequence, not null.
                List<DPoint3d> result = new List<DPoint3d>();
                return result;
            }           
        }

        /// <summary>
        /// Drape a point to the top of the surface
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public DPoint3d DrapePointTop(DPoint3d point)
        {
            // A tolerance of 0 is used.
            return DrapePointTop(point, 0.0);
        }

        /// <summary>
        /// Drape a point to the bottom of the surface
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public DPoint3d DrapePointBottom(DPoint3d point)
        {
            return this.DrapePointBottom(point, 0.0);
        }

        /// <summary>
        /// Drape a point to the top of the surface
        /// </summary>
        /// <param name="point"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        public DPoint3d DrapePointTop(DPoint3d point, double tolerance)
        {
            Bentley.RalmeNo.Geometry.SolidElement solid = m_geometryProxy.GetGeometry();
            if (solid != null)
                return solid.DrapePointTop(point, tolerance);
            // With no geometry this returns a default point, which can't be told apart from a real
            // hit at the origin.
            return new DPoint3d();
        }

        /// <summary>
        /// Drape a point to the bottom of the surface
        /// </summary>
        /// <param name="point"></param>
        /// <param name="tolerance"></param>
        /// <returns></returns>
        public DPoint3d DrapePointBottom(DPoint3d point, double tolerance)
        {
            Bentley.RalmeNo.Geometry.SolidElement solid = m_geometryProxy.GetGeometry();
            if (solid != null)
                return solid.DrapePointBottom(point, tolerance);
            // With no geometry this returns a default point, the same as the top-drape case.
            return new DPoint3d();
        }

        /// <summary>
        /// returns the correct Feature Definition for the SolidEntity type.
        /// </summary>
        public override System.Type ApplicationFeatureDefinitionType
        {
            get
            {
                return typeof(SolidObjectSettings);
            }
        }

        /// <summary>
        /// For internal use only. Returns an initialized SolidEntity object. Used in de-serialization and initialization of data
        /// members.
        /// </summary>
        /// <param name="data"></param>
        internal static SolidEntity Create(Bentley.RalmeNo.Geometry.SolidElement data)
        {
            SolidEntity solidEntity;
            solidEntity = new SolidEntity( data);
            return solidEntity;
        }


        /// <summary>
        /// Drape the surface at a particular DPoint3d and return the points on the surface
        /// </summary>
        /// <param name="point"></param>
        /// <returns></returns>
        public IEnumerable<DPoint3d> DrapePoint(DPoint3d point)
        {
            // Unlike DrapePointsBottom, this returns null when there is no geometry.
            if (this.Surface != null)
                return Surface.DrapePoint(point);
            return null;
        }

        /// <summary>
        /// Gets the volume of the solid.
        /// </summary>
        public double Volume
        {
            get
            {
                // Returns 0 when there is no geometry.
                if (this.Surface != null)
                    return Surface.CalculateVolume();
                return 0.0;
            }
        }

        /// <summary>
        /// Gets the surface area of the surface
        /// </summary>
        public double SurfaceArea
        {
            get
            {
                // Returns 0 when there is no geometry.
                if (this.Surface != null)
                    return Surface.CalculateSurfaceArea();
                return 0.0;
            }
        }
    }
}
