/*
 * Describes the CategoryNameSet type to the EC lightweight layer and links it back to its owning
 * Category. The Class getter builds the class once and registers holder callbacks for the backward
 * direction of Category__CategoryNameSet. This is the counterpart to the forward side mapped by
 * ECCategoryBinder, so the two binders together cover both ends of that relationship.
 */
namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    using System;
    using Be.Rule;
    using Be.Imodel;
    using Bentley.RalmeNo.Annotation;
    using Bentley.RalmeNo.CadSystem.Interfaces;
    using Bentley.RalmeNo.Graphics.EC;
    using Bentley.RalmeNo.Model.EC;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.RalmeNo.DgnPlatform.Platform;
    using Bentley.RalmeNo.CompatibilityAssist.DependentProperty;
    
    using Bentley.ECObjects.Lightweight;
    using Bentley.ECObjects.Schema;
    using Bentley.ECObjects.Instance;

    using Bentley.RalmeNo.Objects.Support;
    
    
    public class ECCategoryNameSetBinder
    {
        /// <summary>
        /// Cache for the built class; it is null until the first read of Class.
        /// </summary>
        private static ModelLightweightClass m_class;
        private const string CLASS_CategoryNameSet = "CategoryNameSet";
        public static ModelLightweightClass Class
        {
            get {
                if (null == m_class)
                    m_class = ModelLightweightClass.Create<CategoryNameSet>(CLASS_CategoryNameSet, ECClassBinder<Bentley.RalmeNo.Model.EC.ECNamedEntitySetEmbeddingBinder>.Class, () => CategoryNameSet.Create());
        
                // This call sits outside the null check, so the holder delegates are set again on
                // every read of Class, including the first.
                m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                return m_class;
            }
        }

        /// <summary>
        /// Returns ParentCategoryHolder only for Category__CategoryNameSet followed backward;
        /// anything else returns null. An instance that is not a CategoryNameSet fails the direct
        /// cast.
        /// </summary>
        private static IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;

            if (relation.RelationshipClass.Name == "Category__CategoryNameSet" && relation.RelatedDirection == RelatedInstanceDirection.Backward)
            {
                return ((CategoryNameSet)instance).ParentCategoryHolder;
            }
    
            return objectHolder;
        }

        /// <summary>
        /// Stores the holder in ParentCategoryHolder under the same name and direction test as
        /// GetObjectHolder, so a holder written here is the one read back there.
        /// </summary>
        private static void SetObjectHolder(Object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == "Category__CategoryNameSet" && relation.RelatedDirection == RelatedInstanceDirection.Backward)
            {
                ((CategoryNameSet)instance).ParentCategoryHolder = holder;
            }
        }

    }
}
