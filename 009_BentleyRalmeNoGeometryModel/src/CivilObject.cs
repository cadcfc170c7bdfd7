using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET.Elements;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.ECClassWrappers;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.GeometryModel.SpatialModel.Utilities;
using Bentley.RalmeNo.GeometryModel.SpatialModel.Utilities.DataPortabilityManagement;
using Bentley.RalmeNo.GeometryModel.ECClasses;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This is the high-level element that all other civil elements must be 
    /// held and referenced by.
    /// </summary>
    public class CivilObject : GeometricComponent
    {
        #region relationship class

        #region constructors and general creation and streaming logic
        
        /// <summary>
        /// Tag strings are made by joining the class name with a suffix and no separator, so they
        /// must stay unchanged to keep finding references already stored under them.
        /// </summary>
        class CivilObjectTags
        {
            private const string         className = "Bentley.RalmeNo.GeometryModel.CivilObject";
            public  const string TAG_Referenced2dEntity = className + "Referenced2dEntity";
            public  const string TAG_Referenced3dEntity = className + "Referenced3dEntity";
            public  const string TAG_ReferencedSurfaceEntity = className + "ReferencedSurfaceEntity";
            public  const string TAG_BaseDTMEntity = className + "BaseDTMEntity";

            private CivilObjectTags() { }
        };

        /// <summary>
        /// Type of entity tag to make explicit.
        /// </summary>
        public enum     CivilObjectTagTypes
        {
            Referenced2dEntity        = 1,
            Referenced3dEntity        = 2,
            ReferencedSurfaceEntity   = 3,
            BaseDTMEntity             = 4,
        };

        /// <summary>
        /// Default constructor.
        /// </summary>
        CivilObject() : base(false) { }

        protected internal CivilObject(bool assignNewSyncId) : base(assignNewSyncId) { }

        // Creates an element.
        internal static CivilObject Create ()                    { return new CivilObject(); }
        
        internal CivilObject (GeometricSpace geomSpace)
                             : base (geomSpace, true)
        {
        }
        #endregion

        /// <summary>
        /// Gets or sets the intrinsic DTM of this civil object. If this civil object is based upon a DTM 
        /// in another file, you may also find the external DTM in a referenced surface entity.
        /// </summary>
        public DTMEntity IntrinsicDTM 
        { 
            get 
            {
                // Only a DTMEntity driven by DTMEntityByElementsRule counts as intrinsic; any
                // other entity under this tag is skipped, and null is returned when none matches.
                foreach (var entity in GetReferenceEntitiesByTag(CivilObjectTagTypes.BaseDTMEntity))
                    if (entity is DTMEntity && (entity as DTMEntity).GeometricRule is DTMEntityByElementsRule)
                        return entity as DTMEntity;
                return null;
            }
            set
            {
                // Nothing is added when the entity is already referenced under any tag, so a
                // second set call never replaces the first value.
                AddReferenceEntity(value, CivilObject.CivilObjectTagTypes.BaseDTMEntity);
            }
        }

        /// <summary>
        /// Add a reference to a linear entity so that it may be persisted with its in-cell computation engine
        /// settings and such.
        /// </summary>
        /// <param name="entity"></param>
        public void AddReferenceLinearEntity (LinearEntity entity)
        {
            if (entity == null)
                return;
            // Duplicates are checked across all tags, not just the one this entity would go under.
            if (EntityExists(entity))
                return;
            if (entity is LinearEntity2dInPlan)
            {
                AddHeldElement (entity, CivilObjectTags.TAG_Referenced2dEntity);
                // The active 3d partner is held together with the plan entity so that both sides
                // of the pair persist together.
                if ((entity as LinearEntity2dInPlan).ActiveLinearEntity3d != null) 
                    if (!EntityExists((entity as LinearEntity2dInPlan).ActiveLinearEntity3d))
                        AddHeldElement ((entity as LinearEntity2dInPlan).ActiveLinearEntity3d, CivilObjectTags.TAG_Referenced3dEntity);
            }
            else if (entity is LinearEntity3d)
            {
                AddHeldElement (entity, CivilObjectTags.TAG_Referenced3dEntity);
                // Mirror of the plan case: a 3d entity brings its parent plan entity under the 2d
                // tag.
                if ((entity as LinearEntity3d).ParentActiveLinearEntity2dInPlan != null)
                    if (!EntityExists((entity as LinearEntity3d).ParentActiveLinearEntity2dInPlan))
                        AddHeldElement((entity as LinearEntity3d).ParentActiveLinearEntity2dInPlan, CivilObjectTags.TAG_Referenced2dEntity);
            }
        }

        /// <summary>
        /// Add a reference to a surface entity so that it may be persisted with its in-cell computation engine
        /// settings and such.
        /// </summary>
        /// <param name="entity"></param>
        public void AddSurfaceEntity (SurfaceEntity entity)
        {
            if (entity == null)
                return;
            if (EntityExists(entity))
                return;
            AddHeldElement (entity, CivilObjectTags.TAG_ReferencedSurfaceEntity);
        }

        /// <summary>
        /// Entities should only be added to civil cells so that owning scope may persist in ECObject land.
        /// </summary>
        /// <param name="component"></param>
        public void AddNestedComponent(GeometricComponent component )
        {
            base.AddNestedComponent(component);
        }

        /// <summary>
        /// Add another arbitrary geometric entity to the reference-entity list.
        /// </summary>
        /// <param name="entity"></param>
        /// <param name="type"></param>
        public void AddReferenceEntity( GeometricEntity entity, CivilObjectTagTypes type )
        {
            // Adds under the tag mapped from the type; an unmapped value maps to the empty tag.
            if (!EntityExists(entity))
            {
                AddHeldElement(entity, GetTagFromType(type));
            }
        }

        /// <summary>
        /// Returns a list of the geometric entities being referenced with this tag and type.
        /// </summary>
        /// <param name="tag"></param>
        /// <returns></returns>
        public IList GetReferenceEntitiesByTag ( CivilObjectTagTypes tag )
        {
            ArrayList entities = new ArrayList();
            foreach (GeometricEntityReference rRef in GetGeometricEntityReferences(GetTagFromType(tag)))
                entities.Add (rRef.ReferencedGeometricEntity);
            return entities;
        }

        public IList GetReferenceEntities()
        {
            ArrayList entities = new ArrayList();
            foreach (GeometricEntityReference rRef in GetGeometricEntityReferences())
                entities.Add(rRef.ReferencedGeometricEntity);
            return entities;
        }

        public IEnumerable<GeometricEntityReference> GetGeometricEntityReferences ()
        {
            return base.GetGeometricEntityReferences();
        }

        public bool RemoveReferenceEntity(GeometricEntity entity)
        {
            // Removing a 3d entity also removes its parent plan entity when that is held; the 3d
            // reference itself is then removed below.
            if (entity is LinearEntity3d)
            {
                LinearEntity2dInPlan entity2d = (entity as LinearEntity3d).ParentActiveLinearEntity2dInPlan;
                if (EntityExists(entity2d))
                    base.RemoveReferenced(entity2d);
            }

            // Returns false, and changes nothing, when the entity is not referenced.
            return (EntityExists (entity) ? base.RemoveReferenced (entity) : false);
        }

        public bool EntityExists(GeometricEntity geometricEntity)
        {
            foreach (object e in GetReferenceEntities())
            {
                // Compares references, not values, so only the same instance matches.
                if ((GeometricEntity)e == geometricEntity)
                    return true;
            }
            return false;
        }

        public QualifiedRelationEmbedding AddEmbeddedElement(GeometricEntity element, string linkType)
        {
            return (base.AddEmbeddedElement(element, linkType));
        }

        public QualifiedRelationEmbedding AddLinearEmbeddedElement(string name, LinearEntity element, string linkType)
        {
            return (base.AddLinearEmbeddedElement(name, element, linkType));
        }

        public QualifiedRelationEmbedding AddSurfaceEmbeddedElement(string name, SurfaceEntity element, string linkType)
        {
            return (base.AddSurfaceEmbeddedElement(name, element, linkType));
        }

        public IEnumerable<GeometricEntityReference> GetGeometricEntityReferences(string linkType)
        {
            return base.GetGeometricEntityReferences(linkType);
        }

        public void RemoveGeometricEntityReferences(string linkType)
        {
            base.RemoveGeometricEntityReferences(linkType);
        }

        string GetTagFromType (CivilObjectTagTypes type)
        {
            switch (type)
            {
                case CivilObjectTagTypes.Referenced2dEntity: 
                    return CivilObjectTags.TAG_Referenced2dEntity;
                case CivilObjectTagTypes.Referenced3dEntity:
                    return CivilObjectTags.TAG_Referenced3dEntity;
                case CivilObjectTagTypes.ReferencedSurfaceEntity:
                    return CivilObjectTags.TAG_ReferencedSurfaceEntity;
                case CivilObjectTagTypes.BaseDTMEntity:
                    return CivilObjectTags.TAG_BaseDTMEntity;
            }
            // Reached only for values outside the four enum members.
            return ""; // should never really hit
        }

        /// <summary>
        /// DTMEntity maps to the surface tag, not the base DTM tag; any type not listed gives the
        /// empty tag.
        /// </summary>
        string GetTagFromType (GeometricEntity type)
        {
            if (type is LinearEntity2dInPlan)
                return CivilObjectTags.TAG_Referenced2dEntity;
            if (type is LinearEntity3d)
                return CivilObjectTags.TAG_Referenced3dEntity;
            if (type is DTMEntity)
                return CivilObjectTags.TAG_ReferencedSurfaceEntity;
            return "";
        }

        /// <summary>
        /// Get the civil element proxy's component name.
        /// </summary>
        public virtual string    ComponentName { get { return StringLocalizer.Instance.GetLocalizedString("CivilObject"); } }

        #endregion

        IObjectHolder        m_civilObjectNameSetHolder = new ObjectHolder();
    }
}
