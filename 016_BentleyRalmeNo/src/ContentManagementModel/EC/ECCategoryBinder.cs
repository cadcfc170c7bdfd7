/*
 * Describes the Category type to the EC lightweight layer. The Class getter builds one
 * ModelLightweightClass. It registers holder and list callbacks for Category relationships and
 * adds a boolean Visible property backed by Category.IsDisplayable. The EC layer then calls the
 * private static callbacks with a Category instance and a relationship or property key. Each
 * callback switches on that key to reach the matching Category member. Only the forward direction
 * of each relationship is mapped here; the backward side of Category__CategoryNameSet is handled
 * by ECCategoryNameSetBinder.
 */
namespace Bentley.RalmeNo.ContentManagementModel.EC
{
    using System;
    using System.Collections;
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
    

    
    public class ECCategoryBinder
    {	
		/// <summary>
		/// Each value is stored as the property data of one LightweightProperty and cast back
		/// inside the boolean delegates to choose the Category member to touch. A new boolean
		/// property needs a new value here and a matching case in both delegates.
		/// </summary>
		private enum PropertyIndex : int
		{
			Category_Visible = 1,
		};			
        /// <summary>
        /// Cache for the class built by Class; it stays null until the first read of Class and is
        /// then reused by every later read.
        /// </summary>
        private static ModelLightweightClass m_class;
        private const string CLASS_Category = "Category";
        /// <summary>
        /// Public so other code can refer to the property by the same name the class registers it
        /// under.
        /// </summary>
        public const string PROP_Category_Visible = "Visible";
        public static ModelLightweightClass Class
        {
            get {
                // Everything inside this block runs only on the first access, so the callbacks and
                // the Visible property are added once to the cached class.
                if (null == m_class)
                {
                    // The lambda lets the class make a new Category through Category.Create(). The
                    // second argument is the class that ECClassBinder returns for
                    // ECNamedEntityEmbeddedBinder.
                    m_class = ModelLightweightClass.Create<Category>(CLASS_Category, ECClassBinder<Bentley.RalmeNo.Model.EC.ECNamedEntityEmbeddedBinder>.Class, () => Category.Create());
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                   
                    // These lambdas only forward to the static delegates below. The PropertyIndex
                    // passed with the property is what those delegates later receive as
                    // propertyData.
                    LightweightBooleanType.ValueDelegate get = (instanceData, propertyData, arrayIndex, propVal) => ECCategoryBinder.GetBooleanDelegate(instanceData, propertyData, arrayIndex, propVal);
                    LightweightBooleanType.SetDelegate set = (instanceData, propertyData, arrayIndex, propVal, value) => ECCategoryBinder.SetBooleanDelegate(instanceData, propertyData, arrayIndex, propVal, value);
                    LightweightBooleanType type = new LightweightBooleanType(get, set);
                    LightweightProperty prop = new LightweightProperty(PROP_Category_Visible, type, PropertyIndex.Category_Visible);
                    m_class.Add(prop); 
    				
                }
                return m_class;
            }
        }

        /// <summary>
        /// Returns the child-side holder only when Category__CategoryNameSet is followed forward
        /// from a Category; any other relationship name, or the backward direction, yields null.
        /// The instance is cast directly, so an object that is not a Category throws
        /// InvalidCastException.
        /// </summary>
        private static IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;

            if (relation.RelationshipClass.Name == "Category__CategoryNameSet" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
            {
                return ((Category)instance).ChildCategoryNameSetHolder;
            }
        
            return objectHolder;
        }

        private static void SetObjectHolder(Object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == "Category__CategoryNameSet" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
            {
                ((Category)instance).ChildCategoryNameSetHolder = holder;
            }
        }

        /// <summary>
        /// Maps each forward Category relationship to the list property that stores its targets;
        /// for example, Category___Role followed forward returns Category.Roles. Unknown names and
        /// backward traversals leave objectList null. Because "as" is used, an instance that is not
        /// a Category becomes null and the member access throws NullReferenceException.
        /// </summary>
        private static IList GetObjectList(Object instance, DirectedRelationship relation)
        {
            IList objectList = null;
            
            switch (relation.RelationshipClass.Name)
            {
                case "Category___GeometryAspect":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) objectList = (instance as Category).GeometryAspects; 
                    break;
                case "Category___ObjectSettings":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) objectList = (instance as Category).ObjectSettings; 
                    break;
                case "Category___AnnotationDefinition":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) objectList = (instance as Category).AnnotationDefinitions; 
                    break;
                case "Category___AnnotationGroup":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) objectList = (instance as Category).AnnotationGroups; 
                    break;
                case "Category___Role":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) objectList = (instance as Category).Roles; 
                    break;
                case "Category___LabelDefinition":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) objectList = (instance as Category).LabelDefinitions; 
                    break;
            }

            return objectList; 
        }

        /// <summary>
        /// Mirror of GetObjectList: assigns the given list to the same Category property for the
        /// same relationship names, and does nothing for unmatched names or the backward direction.
        /// </summary>
        private static void SetObjectList(Object instance, DirectedRelationship relation, IList list)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "Category___GeometryAspect":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) (instance as Category).GeometryAspects = list; 
                    break;
                case "Category___ObjectSettings":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) (instance as Category).ObjectSettings = list; 
                    break;
                case "Category___AnnotationDefinition":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) (instance as Category).AnnotationDefinitions = list; 
                    break;
                case "Category___AnnotationGroup":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) (instance as Category).AnnotationGroups = list; 
                    break;
                case "Category___Role":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) (instance as Category).Roles = list; 
                    break;
                case "Category___LabelDefinition":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) (instance as Category).LabelDefinitions = list; 
                    break;
            }
        }

		/// <summary>
		/// propertyData is the PropertyIndex given when the property was created. For
		/// Category_Visible the value goes to IsDisplayable, and any other index is ignored without
		/// a write.
		/// </summary>
		private static void SetBooleanDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
		{
			PropertyIndex prop = (PropertyIndex)propertyData;		
			switch (prop)
			{
				case PropertyIndex.Category_Visible:
					(instanceData as Category).IsDisplayable =  value;
					return;
			}					
		}
			
		/// <summary>
		/// Example: reading Visible passes Category_Visible (1), so the switch returns
		/// IsDisplayable; an index with no case reads as false.
		/// </summary>
		private static bool GetBooleanDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
			PropertyIndex prop = (PropertyIndex)propertyData;		
			switch (prop)
			{
				case PropertyIndex.Category_Visible:
					return (instanceData as Category).IsDisplayable;
			}
			return false;
		}			
		
    }
}
