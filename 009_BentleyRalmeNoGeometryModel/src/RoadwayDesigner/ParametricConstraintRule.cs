/*
 * Serves as the rule object behind a ParametricConstraint, linking it to a partial horizontal and
 * optionally to one reference surface. The surface is stored as a reference entity under
 * ReferenceTag.ReferenceSurface. SetReferenceSurfaceEntity adds, replaces or removes that
 * reference depending on the old and new values. InternalReferencedEntities reports the base
 * references followed by the surface.
 */
using System.Collections.Generic;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.RalmeNo.Model;
using System;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
    /// <summary/>
    public sealed class ParametricConstraintRule : BaseCorridorElementRule
    {
        private ParametricConstraintRule() { }

        internal static ParametricConstraintRule Create() { return new ParametricConstraintRule(); }

        internal ParametricConstraintRule(CivilModel civilModel, ParametricConstraint parametricConstraint, LinearEntity partialHorizontal) :
            base(civilModel, partialHorizontal, parametricConstraint)
        {
        }

        #region Public Area

        /// <summary/>
        public SurfaceEntity ReferenceSurfaceEntity
        {
            // Returns the entity registered under tag 2, typed as SurfaceEntity.
            get { return base.GetReferenceEntity<SurfaceEntity>((uint)ReferenceTag.ReferenceSurface); }
        }

        /// <summary/>
        public void SetReferenceSurfaceEntity(SurfaceEntity surfaceEntity)
        {
            // Null with an existing surface removes it. A new surface with an existing one
            // replaces it. A new surface with none adds it as mandatory. Null with none does
            // nothing.
            if (surfaceEntity == null && this.ReferenceSurfaceEntity != null)
            {
                this.RemoveReferenceEntity((uint)ReferenceTag.ReferenceSurface, this.ReferenceSurfaceEntity);
            }
            else if (surfaceEntity != null && this.ReferenceSurfaceEntity != null)
            {
                this.ReplaceReferenceEntity((uint)ReferenceTag.ReferenceSurface, this.ReferenceSurfaceEntity, surfaceEntity);
            }
            else if (surfaceEntity != null)
            {
                this.AddMandatoryReferenceEntity((uint)ReferenceTag.ReferenceSurface, surfaceEntity);
            }
        }

        #endregion

        #region Private Area

        /// <summary/>
        private enum ReferenceTag
        {
            /// <summary/>
            ReferenceSurface = 2
        }

        /// <summary>
        /// Lets the iterator below reach the base implementation of the property it overrides;
        /// reading the override there would recurse without end.
        /// </summary>
        private IEnumerable<Entity> GetBaseInternalReferencedEntities()
        {
            return base.InternalReferencedEntities;
        }

        /// <summary/>
        protected override IEnumerable<Entity> InternalReferencedEntities
        {
            get
            {
                foreach (Entity ety in GetBaseInternalReferencedEntities())
                    yield return ety;
                // The surface, if any, is yielded after all base references.
                if (this.ReferenceSurfaceEntity != null) yield return this.ReferenceSurfaceEntity;
            }
        }

        #endregion

        #region Integrity Check internal

        /// <summary/>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {            
        }
        #endregion

        internal override void DoNotInheritFromBaseCorridorElementRuleInAnOutsideAssembly()
        {
            throw new NotImplementedException();
        }
    }
}
