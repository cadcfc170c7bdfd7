using System;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry.Gpr;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base surface rule from a solid entity.
    /// This rule takes a Solid (an optional GeometricEntity or a Geometry graphic class instance) and create a surface class and set it on an optional target entity.
    /// Implementation of this rule require to overrides the EvaluateTargetGeometry() function to construct the target surface data. 
    /// The simple class should be in charge of setting the surface data on the target GeometricEntity.
    /// classes.
    /// </summary>
    public partial class MeshSurfaceBySolidEntityRule : BaseGeometricRule
    {
        /// Enumeration of reference tags.
        internal enum ReferenceTags
        {
            /// <summary>
            /// Tag values identify relations held by the base rule; changing them breaks references
            /// already stored.
            /// </summary>
            SolidEntity =1
        }

        /// <summary>
        /// Enumeration of target tags.
        /// </summary>
        private enum TargetTags
        {
            /// <summary>
            /// Must stay distinct from ReferenceTags used in the same relation set; see
            /// TargetEntityTag.
            /// </summary>
            MeshSurfaceEntity = 1  // also implies TargetGeometricEntity
        }

        // ------------------------------------------------------------------
        /// <summary>
        /// Default constructor for a surface owned entity from a solid.
        /// </summary>
        protected MeshSurfaceBySolidEntityRule() : base() { }

        // ------------------------------------------------------------------
        /// <summary>
        /// Internal function to create a new MeshSurfaceBySolidEntityRule.
        /// </summary>
        internal static MeshSurfaceBySolidEntityRule Create()
        {
            return new MeshSurfaceBySolidEntityRule();
        }

        // ------------------------------------------------------------------
        /// <summary>
        /// Constructor for a surface owned entity from a Solid.
        /// </summary>
        public MeshSurfaceBySolidEntityRule(CivilModel civilModel, NamedEntity solidEntity) : base(civilModel)
        {
            // A non-null entity that is not a SolidEntity is silently ignored, leaving the rule
            // without a reference.
            if ((solidEntity != null) && solidEntity is SolidEntity)
                AddMandatoryReferenceEntity((uint) ReferenceTags.SolidEntity, solidEntity);
        }

        // ------------------------------------------------------------------
        /// <summary>
        /// Constructor for a surface owned entity from a Solid.
        /// </summary>
        /// <param name="civilModel"></param>
        /// <param name="solidEntity"></param>
        /// <param name="factory"></param>
        public MeshSurfaceBySolidEntityRule(CivilModel civilModel, NamedEntity solidEntity, IMeshSurfaceEntityFactory factory) : base(civilModel)
        {
            if ((solidEntity != null) && solidEntity is SolidEntity)
                AddMandatoryReferenceEntity((uint)ReferenceTags.SolidEntity, solidEntity);

            // Creates the target straight away and makes it owned by this rule.
            CreateGeometry(factory, true);
        }

        // ------------------------------------------------------------------
        /// <summary>
        /// Create the target with an MeshElement construct that must provide by other implementation.
        /// </summary>
        /// <param name="factory">An object that defines a method to create a MeshSurfaceEntity entity to contain the <see cref="Bentley.RalmeNo.Geometry.MeshElement"/> returned by ConstructTarget().</param>
        /// <param name="owned">Determine if the entity is to be owned or unowned by the rule.</param>
        private void CreateGeometry(IMeshSurfaceEntityFactory factory, bool owned)
        {
            // ConstructTarget runs before the factory null check, so its work is done even when
            // the factory is missing.
            MeshElement element = ConstructTarget();
            if (factory == null)
                throw new ArgumentNullException("factory");
            if (element == null)
                throw new ArgumentNullException("geometry");
            MeshSurfaceEntity entity = null;
            // The factory receives the constructed mesh and wraps it in the target entity.
            entity = factory.CreateMeshSurfaceEntity(element);
            SetTargetEntity(entity, owned);

            // Subclasses opt in to mark the target as construction geometry.
            if (WantToOverrideGeommetryClass && TargetMeshSurfaceEntity != null)
                TargetMeshSurfaceEntity.GeometryClass = Bentley.RalmeNo.GeometryModel.GeometryClass.Construction;
        }
        // ------------------------------------------------------------------
        /// <summary>
        /// Set the target surface geometry and persist the changes.
        /// </summary>
        /// <param name="objectSpace">The object tracker used to persist the changes; may be null.</param>
        /// <param name="geometry">The new surface geometry.</param>
        private void SetTargetGeometry(IObjectTracker objectSpace, MeshElement geometry)
        {
            // if the new geometry is null, surface no longer valid
            if (geometry == null)
            {
                // A null geometry keeps the old surface on the entity but marks it invalid.
                TargetMeshSurfaceEntity.State = State.Invalid;
            }
            else
            {
                TargetMeshSurfaceEntity.State = State.Valid;
                // this protects against applying transformation and causing every instance to create
                // unnecessary instances; we can still get hit if snapshots/transforms are applied
                // sequentially
                if (TargetMeshSurfaceEntity.Surface == null)
                    TargetMeshSurfaceEntity.AssignGeometryNoClone(geometry);

                // Reassigns only when the surface differs, so an equal surface keeps its current
                // instance.
                if (!TargetMeshSurfaceEntity.Surface.Equals(geometry))
                    TargetMeshSurfaceEntity.AssignGeometryNoClone(geometry);
            }

            // Persistence is optional; with a null tracker the change stays in memory only.
            if (objectSpace != null)
                objectSpace.PersistChanges(this);
        }

        // ------------------------------------------------------------------
        /// <summary>
        /// Set a target entity for the rule.
        /// </summary>
        /// <param name="target">The target entity, it shall be an GraphicalElement or and overload implementation.</param>
        /// <param name="owned">If the entity should be owned or not by the rule.</param>
        public virtual void SetTargetEntity(MeshSurfaceEntity target, bool owned)
        {
            // An existing target is replaced in place and the owned flag is then ignored.
            if (TargetMeshSurfaceEntity != null)
                ReplaceTargetEntity(target);
            else if (owned)
                SetOwnedTargetEntity(target);
            else
                SetTargetEntity(target);
        }


        /// <summary>
        /// Returns the referenced solid entity.
        /// </summary>
        public Bentley.RalmeNo.Model.NamedEntity NamedEntityReference
        {
            // Null when no solid was given or the given entity was not a SolidEntity.
            get { return GetReferenceEntity<Bentley.RalmeNo.Model.NamedEntity>((uint)ReferenceTags.SolidEntity); }
        }

        /// <summary>
        /// Returns the target entity as a mesh surface element.
        /// </summary>
        public MeshSurfaceEntity TargetMeshSurfaceEntity
        {
            get
            {
                return TargetGeometricEntity as MeshSurfaceEntity;
            }
        }

        // ------------------------------------------------------------------
        /// <summary>
        /// Determines whether the geometry class of the target is set to construction.
        /// </summary>
        protected virtual bool WantToOverrideGeommetryClass => false;

        /// <summary>
        /// Returns the target entity.
        /// </summary>
        public override GeometricEntity TargetGeometricEntity
        {
            get { return this.TargetEntity; }
        }

        /// <summary>
        /// Defines the tag identifying the target entity in the relation held by a BaseGeometricRule.
        /// </summary>
        /// <remarks>If this value collides with any relation tags used by subclasses, then those tags must
        /// be adjusted appropriately.</remarks>
        protected override uint TargetEntityTag => (int)TargetTags.MeshSurfaceEntity;


        // ------------------------------------------------------------------
        /// <summary>
        /// Evaluate the target: Construct the geometry and set it on the target entity.
        /// </summary>
        protected override void EvaluateTarget(IObjectTracker objectSpace)
        {
            // Rebuilds the mesh on each evaluation; a null result invalidates the target instead
            // of throwing.
            MeshElement geometry = ConstructTarget();
            SetTargetGeometry(objectSpace, geometry);
        }

        // ------------------------------------------------------------------
        /// <summary>
        /// Check the integrity of this rule.
        /// </summary>
        /// <param name="report"></param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // Reports a missing solid reference as a log entry rather than throwing.
            if (NamedEntityReference == null)
                report.AddLog(true, this, " : Missing NamedEntityReference.");
        }
    }
}
