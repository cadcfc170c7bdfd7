/*
 * Groups a portal's geometry as embedded entities under two tags: mesh surfaces under
 * TAG_MeshSurfaceEntity and 3D outline linear entities under TAG_OutLineLinearEntity. The
 * overloads that take a prefix pick a free component name, build the entity through a featurized
 * factory and pass it to the entity-taking overloads, which skip any object already embedded.
 * Enumeration, removal and name lookup each walk GetGeometricEntityReferences for one tag. Boolean
 * results are applied by copying geometry onto existing surfaces with the same name, not by adding
 * new entities. Holders carry the portal rule and parametric cell, and a counter records touches.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;



namespace Bentley.RalmeNo.GeometryModel.ModelDetailing
{

    public class PortalEntity : GeometricComponent, RoadwayDesigner.IBooleanObject
    {
        /// <summary>
        /// These strings are the tags passed to AddEmbeddedElement and
        /// GetGeometricEntityReferences. Changing either value separates the entity from anything
        /// already stored under the old tag.
        /// </summary>
        public static readonly string TAG_MeshSurfaceEntity = "MeshSurfaceEntity";
        public static readonly string TAG_OutLineLinearEntity = "OutLineLinearEntity";

        /// <summary>
        /// This value is only increased by Touch. It is read or reset through the internal
        /// TouchCount property.
        /// </summary>
        private int m_touchCount;
        IObjectHolder m_ruleHolder = new ObjectHolder();
        IObjectHolder m_parametricCellHolder = new ObjectHolder();

        protected PortalEntity() : base(false) { }

        internal static PortalEntity Create()
        {
            return new PortalEntity();
        }
        internal PortalEntity(GeometricSpace geomSpace)
            : base(geomSpace, true)
        {
        }
        /// <summary>
        /// The `as` cast returns null when the holder is empty or holds something other than a
        /// PortalRule.
        /// </summary>
        public PortalRule Rule
        {
            get { return RuleHolder.ObjectReference as PortalRule; }
        }

        internal IObjectHolder RuleHolder
        {
            get { return m_ruleHolder; }
            set { m_ruleHolder = value; }
        }

        /// <summary>
        /// Returns the parametric cell associated with the portal.
        /// </summary>
        public IObjectHolder ParametricCellHolder
        {
            get { return m_parametricCellHolder; }
            set { m_parametricCellHolder = value; }
        }

        /// <summary>
        /// Returns the parametric cell parameters associated with the portal, or null if none.
        /// </summary>
        public Bentley.ECObjects.Instance.IECInstance Parameters
        {
            get { return null; }
        }

        /// <summary>
        /// Enumerates the surface entities.
        /// </summary>
        public IEnumerable<SurfaceEntity> SurfaceEntites
        {
            get
            {
                // This iterator runs lazily. References whose entity is not a SurfaceEntity are
                // skipped, so it yields the same items as GetSurfaceEntities.
                foreach (GeometricEntityReference reference in GetGeometricEntityReferences(TAG_MeshSurfaceEntity))
                {
                    SurfaceEntity surfaceEntity = reference.ReferencedGeometricEntity as SurfaceEntity;
                    if (null != surfaceEntity)
                        yield return surfaceEntity;
                }
            }
        }

        /// <summary>
        /// Gets the parametric cell entity.
        /// </summary>
        /// <returns>The parametric cell entity, or null if none.</returns>
        public ParametricCellEntity ParametricCellEntity
        {
            get
            {
                // A non-null holder whose object is not a ParametricCellEntity still yields null
                // because of the `as` cast.
                if (null != ParametricCellHolder.ObjectReference)
                {
                    return m_parametricCellHolder.ObjectReference as ParametricCellEntity;

                }
                return null;
            }
        }

        /// <summary>
        /// Adds the entity to the portal entity.
        /// </summary>
        /// <param name="entity"></param>
        internal void AddLinear3d(LinearEntity entity)
        {
            // Duplicates are detected by reference identity across both tags. Re-adding the same
            // object does nothing, but a different object with the same name is added.
            if (false == EntityExists(entity))
                AddEmbeddedElement(entity, TAG_OutLineLinearEntity);
        }
        internal void AddMeshSurface(MeshSurfaceEntity entity)
        {
            if (false == EntityExists(entity))
                AddEmbeddedElement(entity, TAG_MeshSurfaceEntity);
        }
        internal void AddMeshSurface(string prefixName, Bentley.RalmeNo.Geometry.MeshElement mesh, Model.IFeatureFactory featureFactory)
        {
            // The name from GetNextAvailableComponentName becomes the surface's Name, which
            // ApplyBooleanResultToObject later uses to match results.
            string name = GetNextAvailableComponentName(prefixName, "");
            MeshSurfaceEntity meshSurfaceEntity = GetFeaturizedMeshSurfaceEntityFactory(name, featureFactory).CreateMeshSurfaceEntity(mesh);
            AddMeshSurface(meshSurfaceEntity);
        }
        internal void AddLinear3d(string prefixName, Bentley.RalmeNo.LinearGeometry.LinearElement lingstring, Model.IFeatureFactory featureFactory)
        {
            string name = GetNextAvailableComponentName(prefixName, "");
            LinearEntity entity = GetFeaturizedLinearEntity3dFactory(name, featureFactory).CreateLinearEntity3d(lingstring);
            // Outlines are marked InternalConstruction before being embedded. Boolean result
            // surfaces get the same class.
            entity.GeometryClass = GeometryClass.InternalConstruction;
            AddLinear3d(entity);
        }
        /// <summary>
        /// Enumerates the surface entities.
        /// </summary>
        internal IEnumerable<SurfaceEntity> GetSurfaceEntities()
        {
            foreach (GeometricEntityReference reference in GetGeometricEntityReferences(TAG_MeshSurfaceEntity))
            {
                SurfaceEntity surfaceEntity = reference.ReferencedGeometricEntity as SurfaceEntity;
                if (null != surfaceEntity)
                    yield return surfaceEntity;
            }
        }
        /// <summary>
        /// Removes the geometric entities.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        internal void RemoveGeometric(IObjectTracker objectSpace)
        {
            // This deletes the surface reference objects rather than the surfaces they point to.
            // Outline references are not touched. Each reference is marked and persisted
            // individually inside the loop.
            foreach (GeometricComponent.GeometricEntityReference reference in GetGeometricEntityReferences(TAG_MeshSurfaceEntity))
            {
                if (null != reference)
                {
                    objectSpace.MarkForDeletion(reference);
                    objectSpace.PersistChanges(reference);
                }
            }
        }

        /// <summary>
        /// Removes the surfaces referenced by the portal entity.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        internal void RemoveSurface(IObjectTracker objectSpace)
        {
            // The referenced surfaces are deleted one at a time, and references whose entity is
            // not a SurfaceEntity are skipped. The reference objects themselves are left to
            // RemoveGeometric.
            foreach (GeometricComponent.GeometricEntityReference reference in GetGeometricEntityReferences(TAG_MeshSurfaceEntity))
            {
                SurfaceEntity surfaceEntity = reference.ReferencedGeometricEntity as SurfaceEntity;
                if (null != surfaceEntity)
                {
                    objectSpace.MarkForDeletion(surfaceEntity);
                    objectSpace.PersistChanges(surfaceEntity);
                }
            }
        }

        /// <summary>
        /// Removes the linear objects.
        /// </summary>
        /// <param name="objectSpace">The object space.</param>
        internal void RemoveLinear(IObjectTracker objectSpace)
        {
            // Like RemoveSurface, but for the outline tag. Only entities that are LinearEntity are
            // marked and persisted.
            foreach (GeometricComponent.GeometricEntityReference reference in GetGeometricEntityReferences(TAG_OutLineLinearEntity))
            {
                LinearEntity lingstringEntity = reference.ReferencedGeometricEntity as LinearEntity;
                if (null != lingstringEntity)
                {
                    objectSpace.MarkForDeletion(lingstringEntity);
                    objectSpace.PersistChanges(lingstringEntity);
                }
            }
        }

        private bool EntityExists(GeometricEntity geometricEntity)
        {
            // The direct casts require every entity under each tag to be of that tag's type. Any
            // other type raises InvalidCastException instead of being skipped.
            foreach (GeometricEntityReference reference in GetGeometricEntityReferences(TAG_MeshSurfaceEntity))
                if (ReferenceEquals((MeshSurfaceEntity)reference.ReferencedGeometricEntity, geometricEntity))
                    return true;

            foreach (GeometricEntityReference reference in GetGeometricEntityReferences(TAG_OutLineLinearEntity))
                if (ReferenceEquals((LinearEntity)reference.ReferencedGeometricEntity, geometricEntity))
                    return true;

            return false;
        }
        private MeshSurfaceEntity GetSurfaceByName(string name)
        {
            foreach (GeometricEntityReference reference in GetGeometricEntityReferences(TAG_MeshSurfaceEntity))
            {
                // The first surface whose Name equals the argument is returned. Later surfaces
                // with the same name are never found, and null is returned when none match.
                MeshSurfaceEntity entity = (MeshSurfaceEntity)reference.ReferencedGeometricEntity;
                if (entity.Name == name) return entity;
            }
            return null;
        }

        #region Feature Definition Management

        /// <summary>
        /// Gets the type of the application feature definition.
        /// </summary>
        public override Type ApplicationFeatureDefinitionType
        {
            get { return typeof (PortalObjectSettings); }
        }
        #endregion

        internal int TouchCount
        {
            get { return m_touchCount; }
            set { m_touchCount = value; }
        }
        internal void Touch()
        {
            // Increments by exactly one per call, for example 3 becomes 4.
            m_touchCount = m_touchCount + 1;
        }

        #region Editor Support
        /// <summary>
        /// Enumerates the <see cref="MeshSurfaceEntity"/> instances for this boolean object.
        /// </summary>
        /// <returns>The enumeration.</returns>
        public IEnumerable<MeshSurfaceEntity> GetMeshSurfaceEntities()
        {
            // Unlike SurfaceEntites, this filters to MeshSurfaceEntity, so surfaces of other
            // SurfaceEntity types are left out.
            foreach (GeometricEntityReference reference in GetGeometricEntityReferences(TAG_MeshSurfaceEntity))
            {
                MeshSurfaceEntity meshSurfaceEntity = reference.ReferencedGeometricEntity as MeshSurfaceEntity;
                if (null != meshSurfaceEntity)
                    yield return meshSurfaceEntity;
            }
        }

        public IEnumerable<LinearEntity> GetLinear3dEntities()
        {
            foreach (GeometricEntityReference reference in GetGeometricEntityReferences(TAG_OutLineLinearEntity))
            {
                LinearEntity linearEntity3D = reference.ReferencedGeometricEntity as LinearEntity;
                if (null != linearEntity3D)
                {
                    yield return linearEntity3D;
                }
            }
        }

        #endregion
        #region IBooleanObject Members

        public void ApplyBooleanResultToObject(IList<MeshSurfaceEntity> booleanResultSurfaces)
        {
            // A null or empty list leaves the portal unchanged.
            if (null == booleanResultSurfaces || booleanResultSurfaces.Count == 0)
                return;

            foreach (MeshSurfaceEntity entity in booleanResultSurfaces)
            {
                // The incoming entity is reclassified even when no portal surface matches its
                // name.
                entity.GeometryClass = GeometryClass.InternalConstruction;

                // For example, a result named "A" whose name matches an embedded surface gives
                // that surface the result's Surface geometry. The result entity itself is never
                // embedded, and results with no matching name are ignored.
                MeshSurfaceEntity targetEntity = GetSurfaceByName(entity.Name);
                if (null != targetEntity)
                    targetEntity.AssignGeometry(entity.Surface);
            }
        }

        #endregion
    }
}
