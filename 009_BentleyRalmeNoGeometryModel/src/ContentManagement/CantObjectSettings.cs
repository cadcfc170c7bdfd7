/*
 * Holds the settings for cant objects: a linear geometry aspect stored under a tag and a plan
 * annotation group, whose tag and target type are the only ones the annotation checks accept.
 * During a library copy, the base copy runs first. For a cant source, the plan annotation group is
 * then found by name in the target model or added from the library. Its per-definition role
 * overrides are then rebuilt with roles resolved in the target model. The m_presentationSync
 * delegate picks the path: when it is set, the name lookup is skipped, so the group is always
 * added and synced. The sub-category interface accepts only the exact names CIVIL and CANT.
 */
using System;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
{
    public class CantObjectSettings : ApplicationObjectSettings, ISubCategorizedApplicationObjectSettings
    {
        public const string SCHEMA_NAME = "CIVIL";
        public const string CANT_CLASS_NAME = "CANT";

        public static CantObjectSettings Create()
        {
            return new CantObjectSettings();
        }

        #region <editor-fold desc="Attachment and Detachment">

        /// <summary>
        /// Overrides without calling the base, so whatever the base class does when settings are
        /// assigned to an entity does not run for cant settings.
        /// </summary>
        protected override void OnAssignedToEntity(IObjectTracker objectSpace, FeaturizedEntity entity, DependencyCycleInfo info)
        { }

        #endregion

        #region <editor-fold desc="Copying">

        protected override void OnCopyFrom(IObjectTracker targetObjectSpace, ContentManagementModel.ContentManagementModel targetModel, IObjectTracker libraryObjectSpace,ApplicationObjectSettings sourceObjectSetting)
        {
            // The base copy runs before the type check, so a source that is not CantObjectSettings
            // still gets the shared base copy and skips only the annotation group step.
            base.OnCopyFrom(targetObjectSpace, targetModel, libraryObjectSpace, sourceObjectSetting);

            var sourceCantObjectSettings = sourceObjectSetting as CantObjectSettings;

            if (sourceCantObjectSettings == null)
                return;

            this.CopyAnnotationGroupFrom(targetObjectSpace, targetModel, sourceCantObjectSettings);
        }

        void CopyAnnotationGroupFrom(IObjectTracker targetObjectSpace, ContentManagementModel.ContentManagementModel targetModel, CantObjectSettings cantObjectSettings)
        {
            if (cantObjectSettings == null)
                return;

            var sourcePlanAnnotationGroup = cantObjectSettings.PlanAnnotationGroup;

            if (sourcePlanAnnotationGroup != null)
            {
                AnnotationGroup targetPlanAnnotationGroup = null;

                // An existing target group with the same name is reused as it is, so its
                // definitions, not the library's, drive the role copy below.
                if (this.m_presentationSync == null)
                    targetPlanAnnotationGroup = targetModel.GetAnnotationGroup(sourcePlanAnnotationGroup.Name);

                if (targetPlanAnnotationGroup == null)
                {
                    targetPlanAnnotationGroup = ContentManagementModel.ContentManagementModel.AddAnnotationGroupFromLibrary(targetObjectSpace, targetModel, sourcePlanAnnotationGroup);

                    if (this.m_presentationSync != null)
                    {
                        targetPlanAnnotationGroup.SyncFrom(targetObjectSpace, targetModel, null, sourcePlanAnnotationGroup, this.m_presentationSync);
                        this.m_presentationSync(targetPlanAnnotationGroup);
                    }
                }

                if (targetPlanAnnotationGroup != null)
                {
                    // Role overrides are matched by definition name, not by object. For example,
                    // target definitions A and B against source A and C give A the roles of source
                    // A, while B keeps only what GetOrCreateRoleOverride returns for it.
                    var sourceRoleSetOverrides = cantObjectSettings.GetAnnotationGroupReference(Annotation.Plan.TAG);
                    var targetRoleSetOverrides = this.AddAnnotationGroupInternal(Annotation.Plan.TAG, targetPlanAnnotationGroup);

                    //For each annotation definition in the target annotation group (newly added), check if it exists in the source
                    //Then, copy the roles from the source annotation group for that definition
                    foreach (var annotationDefinition in targetPlanAnnotationGroup.AnnotationDefinitions)
                    {
                        var targetRoleSetOverride = targetRoleSetOverrides.GetOrCreateRoleOverride(annotationDefinition);

                        foreach (var roleSetOverrideEntry in sourcePlanAnnotationGroup.AnnotationDefinitions)
                        {
                            if (annotationDefinition.Name.Equals(roleSetOverrideEntry.Name))
                            {
                                foreach (var sourceRoleSetOverride in sourceRoleSetOverrides.GetOrCreateRoleOverride(roleSetOverrideEntry)
                                    .Roles)
                                {
                                    // Roles are looked up or added by name in the target model, so
                                    // the target override holds target-model roles. The matching
                                    // scans every target definition against every source
                                    // definition.
                                    var role = targetModel.GetRoleAndAddIfNotExist(sourceRoleSetOverride.Name);
                                    targetRoleSetOverride.AddRole(role);
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Accepts a group only for the plan tag, and only when the group's target type equals the
        /// plan target type; every other tag is rejected.
        /// </summary>
        protected override bool CheckAnnotationGroup(string tag, AnnotationGroup annotationGroup)
        {
            if (tag != Annotation.Plan.TAG)
                return false;

            if (annotationGroup.TargetType != Annotation.Plan.TARGET_TYPE)
                return false;

            return true;
        }


        /// <summary>
        /// Maps the plan tag to its target type; any other tag returns false with a null out value.
        /// </summary>
        protected override bool TryGetAnnotationTargetTypeInternal(string tag, out SchemaNameClassNamePair targetType)
        {
            if (tag == Annotation.Plan.TAG)
            {
                targetType = Annotation.Plan.TARGET_TYPE;
                return true;
            }

            targetType = null;
            return false;
        }
        #endregion

        private const string m_tagLinearGeometryAspect = "TagLinear";
        public GeometryAspect LinearGeometryAspect
        {
            get
            {
                return this.GetGeometryAspectByTag(m_tagLinearGeometryAspect);
            }
            set
            {
                this.SetGeometryAspectByTag(m_tagLinearGeometryAspect, value);
            }
        }

        bool ISubCategorizedApplicationObjectSettings.SupportsTarget(string schemaName, string className)
        {
            return schemaName == SCHEMA_NAME
                   && className == CANT_CLASS_NAME;
        }

        /// <summary>
        /// Empty body: the schema, class and subcategory passed in are not stored.
        /// </summary>
        void ISubCategorizedApplicationObjectSettings.SetTarget(string schemaName, string className, string subcategory)
        {
        }

        /// <summary>
        /// True only when the given settings yield a non-null CantObjectSettings through
        /// TryGetApplicationObjectSettings.
        /// </summary>
        bool ISubCategorizedApplicationObjectSettings.IsSameType(ObjectSettings selectObjectSettings)
        {
            return selectObjectSettings.TryGetApplicationObjectSettings<CantObjectSettings>(out var csos)
                   && csos != null;
        }

        #region <editor-fold desc="Annotation group accessors">
        public AnnotationGroup PlanAnnotationGroup
        {
            get
            {
                return ((IAnnotationHost)this).GetAnnotationGroup(Annotation.Plan.TAG);
        }
        }
        #endregion

        #region <editor-fold desc="Annotation">
        public sealed class Annotation
        {
            public sealed class Plan
            {
                /// <summary>
                /// Key for the plan annotation group, used by the getter, the annotation checks and
                /// the role override lookups during copying.
                /// </summary>
                public const string TAG = "CantObjectSettings_AnnotationGroup_Plan";
                internal static readonly SchemaNameClassNamePair TARGET_TYPE = new SchemaNameClassNamePair("Civil", "Cant");
        }
        }
        #endregion

    }
}
