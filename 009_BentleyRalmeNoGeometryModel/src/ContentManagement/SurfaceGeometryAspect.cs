using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    /// <summary>
    /// The SurfaceGeometryAspect class.
    /// </summary>
    public sealed class SurfaceGeometryAspect : GeometricGeometryAspect
    {

        // Instantiate
        private SurfaceGeometryAspect() { }

        internal static SurfaceGeometryAspect Create()
        {
            return new SurfaceGeometryAspect();
        }
       
        /// <summary>
        /// Overriden to specify which draw symbology to use for different stroke types
        /// </summary>
        protected override void GetDrawForEntity(FeaturizedEntity entity, out string draw, out string xsCutDraw)
        {
            // Surfaces never get a separate cross-section cut symbology, so the cut draw stays
            // empty and the caller skips that step.
            xsCutDraw = string.Empty;
            // The aspect's own 3D path, falling back to its default path, is used for any entity
            // not matched below.
            draw = ThreeDTemplatePath;
            if (entity is ProfileEntity)
            {
                // Profiles use this aspect's profile template, not the mesh settings.
                draw = ProfileTemplatePath;
            }
            else if (entity is MeshSurfaceEntity)
            {
                MeshSurfaceEntity mse = entity as MeshSurfaceEntity;
                // Replaced and Removed parts both take the replaced aspect from the mesh settings;
                // if that lookup fails the draw stays at this aspect's 3D path.
                if (mse.MaterialPartSubtype == MeshSurfaceEntity.MaterialSubtype.Replaced ||
                  mse.MaterialPartSubtype == MeshSurfaceEntity.MaterialSubtype.Removed)
                {
                    MeshObjectSettings settings = GetMeshObjectSettingsFromElement(mse);
                    if (settings != null)
                    {
                        SurfaceGeometryAspect ga = settings.ReplacedGeometryAspect as SurfaceGeometryAspect;
                        if (ga != null)
                            draw = ga.ThreeDTemplatePath;
                    }
                }
                else if (mse.MaterialPartSubtype == MeshSurfaceEntity.MaterialSubtype.RemovedAndReplaced)
                {
                    MeshObjectSettings settings = GetMeshObjectSettingsFromElement(mse);
                    if (settings != null)
                    {
                        SurfaceGeometryAspect ga = settings.RemovedAndReplacedGeometryAspect as SurfaceGeometryAspect;
                        if (ga != null)
                            draw = ga.ThreeDTemplatePath;
                    }
                }
                else
                {
                    // Ordinary mesh parts use the mesh settings' own surface aspect, when it is a
                    // surface aspect.
                    MeshObjectSettings settings = GetMeshObjectSettingsFromElement(mse);
                    if (settings != null)
                    {
                        SurfaceGeometryAspect ga = settings.SurfaceGeometryAspect as SurfaceGeometryAspect;
                        if (ga != null)
                            draw = ga.ThreeDTemplatePath;
                    }
                }
            }
        }

        /// <summary>
        /// Returns null unless the entity is a designed (normal-class, not construction) mesh whose object settings exist, are
        /// displayable and hold MeshObjectSettings.
        /// </summary>
        private MeshObjectSettings GetMeshObjectSettingsFromElement(MeshSurfaceEntity entity)
        {
            if (entity != null && entity.GeometryClass == Bentley.RalmeNo.GeometryModel.GeometryClass.Normal)
            {
                ObjectSettings os = entity.ObjectSettings;
                if (os != null && os.IsDisplayable)
                {
                    MeshObjectSettings settings;
                    if (os.TryGetApplicationObjectSettings(out settings))
                    {
                        return settings;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the entity type this aspect is applied to.
        /// </summary>
        public override Type DomainClass
        {
            // The provider is looked up by this type when the aspect is applied.
            get { return typeof(SurfaceEntity); }
        }

        /// <summary>
        /// Creates a new surface geometry aspect.
        /// </summary>
        /// <returns>The new surface geometry aspect.</returns>
        public static SurfaceGeometryAspect CreateNewSurfaceGeometryAspect()
        {
            return Create();
        }

        #region Annotation Supports

        /// <summary>
        /// The annotation tag for profile display.
        /// </summary>
        public const string SURFACEANNOTATIONTAG = "SurfaceGeometryAspect_Annotation_Profile";

        /// <summary>
        /// Single target type shared by the annotation tag and the enumeration below.
        /// </summary>
        private static readonly SchemaNameClassNamePair PROFILETARGETTYPE = new SchemaNameClassNamePair("Civil", "Profile");

        /// <summary>
        /// Gets the annotation target types.
        /// </summary>
        public static IEnumerable<SchemaNameClassNamePair> AnnotationTargetTypes
        {
            get
            {
                yield return PROFILETARGETTYPE;
            }
        }

        /// <summary>
        /// Gets the annotation group used for profile display.
        /// </summary>
        public Bentley.RalmeNo.ContentManagementModel.AnnotationGroup ProfileAnnotationGroup { get { return GetAnnotationGroup(SURFACEANNOTATIONTAG); } }

        /// <summary>
        /// Gets the Role Set Overrides for profile display.
        /// </summary>
        public IEnumerable<RoleSetOverrides> ProfileRoleSetOverrides { get { return GetRoleSetOverrides(SURFACEANNOTATIONTAG); } }

        /// <summary>
        /// Get the target type for the specified tag.
        /// </summary>
        /// <param name="tag">The annotation tag.</param>
        /// <param name="targetType">The target type.</param>
        public override bool TryGetAnnotationTargetType(string tag, out SchemaNameClassNamePair targetType)
        {
            targetType = null;
            // Only the profile annotation tag maps to a target type; any other tag returns false
            // with a null target.
            if (tag == SURFACEANNOTATIONTAG)
            {
                targetType = PROFILETARGETTYPE;
                return true;
            }

            return false;
        }

        #endregion
    }
}
