/*
 * Defines the contracts for surface entities and the incremental clippers they hand out. A caller
 * gets a clipper from GetSurfaceClipper, applies one or more Clip or Boolean calls, then either
 * reads a new entity from GetClippedSurfaceEntity or GetBooleanSurfaceEntity, or writes the result
 * into an existing entity through the Assign methods. The mesh implementation keeps the running
 * result between calls.
 */
using System;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.Model;
using System.Collections.Generic;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Incremental Surface Clipping to help clients with intermediate values when applying
    /// multiple MVCs or BVCs to a surface.
    /// </summary>
    internal abstract class IncrementalSurfaceClipper
        {
            /// <summary>
            /// Both Clip overloads do nothing by default, so a subclass overrides only the forms it
            /// supports.
            /// </summary>
            public virtual void Clip(PolyfaceHeader meshPunch, SurfaceEntityClippingMethod clipMethod, bool heal) { }
            public virtual void Clip(Bentley.GeometryNET.CurveVector cvBoundary, SurfaceEntityClippingMethod clipMethod)
                {}
            
            public abstract void Boolean ( SurfaceEntityNameSet meshEntSet, SurfaceEntityBooleanMethod booleanMethod );
            public abstract void Boolean(List<SurfaceEntity> meshEntList, SurfaceEntityBooleanMethod booleanMethod);

            public abstract void AssignBooleanResultToSurfaceEntity(SurfaceEntity surfaceEntity);

            public abstract bool HasClip { get;}
            public abstract int ClippingStatus {get;}
            public abstract SurfaceEntity GetClippedSurfaceEntity ();
            public abstract SurfaceEntity GetBooleanSurfaceEntity ();
            public abstract void AssignResultToSurfaceEntity ( SurfaceEntity surfaceEntity );

            /// <summary>
            /// Null unless a subclass overrides it, so callers must check.
            /// </summary>
            public virtual IList<Bentley.TerrainModelNET.DTMFeatureId> DTMFeaturedIds { get { return null; } }
        }

    /// <summary>
    /// Abstract base class for all surface entity types.
    /// </summary>
    public abstract class SurfaceEntity : GeometricEntity
    {
        internal abstract IncrementalSurfaceClipper GetSurfaceClipper ();

       /// <summary>
        /// Clone the surface entity -- deep copy.
        /// </summary>
        /// <returns></returns>
        public abstract SurfaceEntity Clone ();

        public abstract SurfaceElement SurfaceElement { get; }
        public abstract List<LinearEntity> GetBoundaries ();
        /// <summary>
        /// Because this member is internal and abstract, no concrete subclass can be written
        /// outside this assembly.
        /// </summary>
        internal abstract void DoNotInheritFromSurfaceEntityInAnOutsideAssembly ();

        protected SurfaceEntity(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
        }
    }
}
