/*
 * A geometry aspect for point entities that picks a draw template path from the entity's geometric
 * space and maps three annotation tags to their target types. When OverrideCellsWithSharedCells is
 * set, it switches the point provider's matching flag on for the length of the base assign or
 * apply call and then resets it to false. OnAssignedToEntity uses m_assignProcessor as an
 * in-progress marker. A call that arrives while the outer call's base step is running finds the
 * field set and runs the base step without touching the provider flag again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    #region PointGeometryAspect

    /// <summary>
    /// Geometry Aspect class for Point geometry annotation
    /// </summary>
    [ProviderExtension]
    public sealed class PointGeometryAspect : GeometricGeometryAspect
    {
        #region Constructor
        /// <summary>
        /// Factory method to construct a Point Geometry Aspect object.
        /// </summary>
        internal static PointGeometryAspect Create ()
        {
            // Gives the same result as CreateNewPointGeometryAspect, since both construct a fresh
            // instance.
            return new PointGeometryAspect();
        }
        private PointGeometryAspect()
        {}
        #endregion

        #region Variables
        /// <summary>
        /// Non-null only while the outer OnAssignedToEntity runs its base call; it is null at all
        /// other times.
        /// </summary>
        private Action<IObjectTracker, Type, FeaturizedEntity, DependencyCycleInfo> m_assignProcessor;

        /// <summary>
        /// Copied onto the point provider during assignment and apply, so changing it affects only
        /// later calls.
        /// </summary>
        public bool OverrideCellsWithSharedCells { get; set; }
        #endregion

        #region IGeometryAspect Implementation

        /// <summary>
        /// Determine the draw path for the specified entity.  This should set the draw
        /// path based upon PlanTemplatePath and whatever other aspect properties
        /// the implementation supports.
        /// </summary>
        protected override void GetDrawForEntity (FeaturizedEntity entity, out string draw, out string xsCutDraw)
        {
            draw = string.Empty;
            // A point never gets a cross-section cut path; this stays empty on every branch.
            xsCutDraw = string.Empty;
            // An entity that is not a GeometricEntity, or that has no geometric space, takes the
            // else branch and uses DefaultTemplatePath.
            if (entity is GeometricEntity geomItem && geomItem.GeometricSpace != null)
            {
                switch (geomItem.GeometricSpace.GeometricSpaceType)
                {
                    case GeometricSpaceType.PlanSpace:
                        draw = PlanTemplatePath;
                        break;
                    case GeometricSpaceType.ThreeDSpace:
                        draw = ThreeDTemplatePath;
                        break;
                    case GeometricSpaceType.LongSectionSpace:
                        draw = ProfileTemplatePath;
                        break;
                    case GeometricSpaceType.LinearAssociatedSpace:
                        draw = SchematicTemplatePath;
                        break;
                    default:
                        // Any space type not listed above, for example a space other than plan,
                        // 3D, long section or linear associated, uses DefaultTemplatePath.
                        draw = DefaultTemplatePath;
                        break;
                }
            }
            else
            {
                draw = DefaultTemplatePath;
            }
        }
        #endregion

        public override Type DomainClass => typeof(PointFeaturizedEntity);

        #region Factory
        /// <summary>
        /// Creates a PointGeometryAspect
        /// </summary>
        /// <returns>PointGeometryAspect</returns>
        public static PointGeometryAspect CreateNewPointGeometryAspect()
        {
            return new PointGeometryAspect();
        }

        #endregion

        #region Annotation Groups

        /// <summary>
        /// Each target type is paired with one tag below in TryGetAnnotationTargetType.
        /// </summary>
        private static readonly SchemaNameClassNamePair POINTTARGETTYPE = new SchemaNameClassNamePair ("Civil", "PointEntity2d");
        private static readonly SchemaNameClassNamePair PROFILETARGETTYPE = new SchemaNameClassNamePair ("Civil", "ProfilePointEntity");
        private static readonly SchemaNameClassNamePair SCHEMATICTARGETTYPE = new SchemaNameClassNamePair ("Civil", "SchematicPointEntity");

        public const string POINTANNOTATIONTAG = "PointGeometryAspect_Annotation_Point";
        public const string POINTSCHEMATICANNOTATIONTAG = "PointGeometryAspect_Annotation_Schematic_Point";
        public const string POINTPROFILEANNOTATIONTAG = "PointGeometryAspect_Annotation_Profile_Point";

        public static IEnumerable<SchemaNameClassNamePair> AnnotationTargetTypes
        {
            get
            {
                // The yield order is point, then profile, then schematic.
                yield return POINTTARGETTYPE;
                yield return PROFILETARGETTYPE;
                yield return SCHEMATICTARGETTYPE;
            }
        }

        public AnnotationGroup PointAnnotationGroup => GetAnnotationGroup (POINTANNOTATIONTAG);
        public AnnotationGroup PointProfileAnnotationGroup => GetAnnotationGroup (POINTPROFILEANNOTATIONTAG);
        public AnnotationGroup PointSchematicAnnotationGroup => GetAnnotationGroup (POINTSCHEMATICANNOTATIONTAG);

        /// <summary>
        /// Only the point and profile overrides are combined; schematic overrides are not part of
        /// this sequence.
        /// </summary>
        public IEnumerable<RoleSetOverrides> PointRoleSetOverrides => GetRoleSetOverrides(POINTANNOTATIONTAG).Concat(GetRoleSetOverrides(POINTPROFILEANNOTATIONTAG));

        public override bool TryGetAnnotationTargetType (string tag, out SchemaNameClassNamePair targetType)
        {
            // An unknown tag returns false with targetType left null.
            targetType = null;
            switch (tag)
            {
                case POINTANNOTATIONTAG:            targetType = POINTTARGETTYPE; return true;
                case POINTPROFILEANNOTATIONTAG:     targetType = PROFILETARGETTYPE; return true;
                case POINTSCHEMATICANNOTATIONTAG:   targetType = SCHEMATICTARGETTYPE; return true;
                default: return false;
            }
        }

        #endregion
        #region Overrides
        protected override void OnAssignedToEntity (IObjectTracker objectSpace, Type domainClass, FeaturizedEntity entity, DependencyCycleInfo info)
        {
            if (OverrideCellsWithSharedCells)
            {
                if (m_assignProcessor == null)
                {
                    // The provider is looked up by DomainClass, which is PointFeaturizedEntity. If
                    // it lacks the enhancements interface, no flag is set, but the base assignment
                    // still runs.
                    var provider = ContentManagementProviders.Instance.GetGeometryAspectProvider (DomainClass) as IPointGeometryAspectProviderEnhancements;
                    if (provider != null)
                    {
                        provider.OverridePointCellsWithSharedCells = true;
                    }

                    // The base call is stored in the field so that a nested call made during it
                    // sees a non-null field and takes the else branch.
                    m_assignProcessor = (_objectSpace, _domainClass, _entity, _info) =>
                    {
                        base.OnAssignedToEntity (_objectSpace, _domainClass, _entity, _info);
                    };
                    m_assignProcessor (objectSpace, domainClass, entity, info);
                    // Cleared so that the next top-level call sets the provider flag up again.
                    m_assignProcessor = null;

                    if (provider != null)
                    {
                        // Reset to false rather than to its earlier value.
                        provider.OverridePointCellsWithSharedCells = false;
                    }
                }
                else
                {
                    // Nested path: runs the base assignment directly while the outer call still
                    // holds the provider flag on.
                    m_assignProcessor (objectSpace, domainClass, entity, info);
                }
            }
            else
            {
                // With the option off, the provider flag is never touched.
                base.OnAssignedToEntity (objectSpace, domainClass, entity, info);
            }
        }

        protected override void ProviderApplyGeometryAspectToObject (IObjectTracker objectSpace, FeaturizedEntity entity, ObjectChangeInfo changeInfo, DependencyCycleInfo info, string draw, GeometryAspectProvider provider)
        {
            var enhancedPointsProvider = provider as IPointGeometryAspectProviderEnhancements;
            if (enhancedPointsProvider != null)
            {
                // The flag holds this aspect's setting only for the base call below, and it is set
                // back to false right after.
                enhancedPointsProvider.OverridePointCellsWithSharedCells = this.OverrideCellsWithSharedCells;
                base.ProviderApplyGeometryAspectToObject (objectSpace, entity, changeInfo, info, draw, provider);
                enhancedPointsProvider.OverridePointCellsWithSharedCells = false;
            }
            else
            {
                // Providers without the enhancements interface are applied without any shared-cell
                // setting.
                base.ProviderApplyGeometryAspectToObject (objectSpace, entity, changeInfo, info, draw, provider);
            }
        }

#endregion
    }
    #endregion
}
