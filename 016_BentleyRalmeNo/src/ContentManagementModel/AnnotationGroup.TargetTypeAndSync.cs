using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// The group's target type (the class of object it annotates, as the geometry model's object settings check it)
    /// and its sync from a library group (as the geometry model's cant settings sync the plan group they add).
    /// </summary>
    public partial class AnnotationGroup
    {
        /// <summary>
        /// The target of the subcategory the group is filed under, as the registered annotation group providers pair
        /// their subcategories with targets; None when no provider names that subcategory.
        /// </summary>
        public SchemaNameClassNamePair TargetType
        {
            get
            {
                Category category = ParentCategory;
                if (category != null)
                {
                    foreach (ApplicationAnnotationGroupProvider provider in ContentManagementProviders.Instance.GetListOfAnnotationGroupProviders())
                    {
                        int index = provider.Subcategories.IndexOf(category.Name);
                        List<SchemaNameClassNamePair> targets = provider.SubcategoriesTarget;
                        if (index >= 0 && index < targets.Count)
                            return targets[index];
                    }
                }
                return SchemaNameClassNamePair.None;
            }
        }

        /// <summary>
        /// Copies the source group's description and definitions with their roles (CopyFrom) when the target is a
        /// content-management model, then persists the group. A source that is not an AnnotationGroup is ignored.
        /// </summary>
        public void SyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity, Action<INamedEntity> presentationSync)
        {
            AnnotationGroup source = sourceEntity as AnnotationGroup;
            if (source == null)
                return;
            ContentManagementModel model = targetModel as ContentManagementModel;
            if (model != null)
                CopyFrom(model, source, targetObjectSpace);
            targetObjectSpace.PersistChanges(this);
        }
    }
}
