/*
 * Describes the ContentManagementModel type to the EC lightweight layer. The Class getter builds
 * the class once on first access. It registers holder callbacks, adds five string prefix
 * properties that share one string type, and adds a boolean Visible property backed by
 * IsDisplayable. The EC layer later calls the private callbacks with a model instance and either a
 * relationship or a PropertyIndex key. Each callback switches on that key to reach one member of
 * the model. All twelve relationships handled here are name-set holders traversed in the forward
 * direction from the model.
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
    
    
    public class ECContentManagementModelBinder
    {
		/// <summary>
		/// Each value is attached to one LightweightProperty and comes back as propertyData in the
		/// delegates. Indices 1 to 5 belong to the string prefix properties and 6 to Visible; the
		/// boolean delegates act only on Visible.
		/// </summary>
		private enum PropertyIndex : int
		{
			CategoryNamePrefix = 1,
			GeometryAspectNamePrefix = 2,
			StateNamePrefix = 3,
			RoleNamePrefix = 4,
			ParameterDefinitionNamePrefix = 5,
			Visible = 6,
		};			
    	/// <summary>
    	/// Cache for the class built by Class; null until the first read, then reused by every
    	/// later read.
    	/// </summary>
    	private static ModelLightweightClass m_class;
		/// <summary>
		/// The prefix property names carry the class name as a prefix, while the Visible property
		/// is registered under the bare name "Visible".
		/// </summary>
		private const string PROP_ContentManagementModel_CategoryNamePrefix = "ContentManagementModel_CategoryNamePrefix";
		private const string PROP_ContentManagementModel_GeometryAspectNamePrefix = "ContentManagementModel_GeometryAspectNamePrefix";
		private const string PROP_ContentManagementModel_ParameterDefinitionNamePrefix = "ContentManagementModel_ParameterDefinitionNamePrefix";
		private const string PROP_ContentManagementModel_StateNamePrefix = "ContentManagementModel_StateNamePrefix";
		private const string PROP_ContentManagementModel_RoleNamePrefix = "ContentManagementModel_RoleNamePrefix";
		private const string PROP_ContentManagementModel_InstanceId = "ContentManagementModel_InstanceId";
		/// <summary>
		/// Same text as ECCategoryBinder.PROP_Category_Visible, so both classes expose the display
		/// flag under one property name.
		/// </summary>
		public  const string PROP_ContentManagementModel_Visible = "Visible";
    	public static ModelLightweightClass Class
        {
            get {
                // Everything inside this block runs once, so the holder callbacks and all six
                // properties are added to the cached class a single time.
                if (null == m_class)
    			{
                    // The lambda lets the class make a new model through
                    // ContentManagementModel.Create(). The second argument is the class that
                    // ECClassBinder returns for ECDataSetModelBinder.
                    m_class = ModelLightweightClass.Create<ContentManagementModel>("ContentManagementModel", ECClassBinder<Bentley.RalmeNo.Model.EC.ECDataSetModelBinder>.Class, () => ContentManagementModel.Create());
    
					// One LightweightStringType is built here and passed to all five prefix
					// properties below. The PropertyIndex given to each property is what tells the
					// shared delegates which property is being read or written.
					LightweightStringType.ValueDelegate getStringDelegate = (instanceData, propertyData, arrayIndex, propVal) => ECContentManagementModelBinder.GetStringDelegate(instanceData, propertyData, arrayIndex, propVal);
					LightweightStringType.SetDelegate setStringDelegate = (instanceData, propertyData, arrayIndex, propVal, value) => ECContentManagementModelBinder.SetStringDelegate(instanceData, propertyData, arrayIndex, propVal, value);
					LightweightStringType strType = new LightweightStringType(getStringDelegate, setStringDelegate);

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    {
                        // Each property sits in its own block so the local name prop can be
                        // reused; the five blocks differ only in the name constant and the
                        // PropertyIndex.
                        LightweightProperty prop = new LightweightProperty(PROP_ContentManagementModel_CategoryNamePrefix, strType, PropertyIndex.CategoryNamePrefix);
                        m_class.Add(prop); 
                    }
                    {
                        LightweightProperty prop = new LightweightProperty(PROP_ContentManagementModel_GeometryAspectNamePrefix, strType, PropertyIndex.GeometryAspectNamePrefix);
                        m_class.Add(prop); 
                    }
                    {
                        LightweightProperty prop = new LightweightProperty(PROP_ContentManagementModel_StateNamePrefix, strType, PropertyIndex.StateNamePrefix);
                        m_class.Add(prop); 
                    }
                    {
                        LightweightProperty prop = new LightweightProperty(PROP_ContentManagementModel_RoleNamePrefix, strType, PropertyIndex.RoleNamePrefix);
                        m_class.Add(prop); 
                    }
                    {
                        LightweightProperty prop = new LightweightProperty(PROP_ContentManagementModel_ParameterDefinitionNamePrefix, strType, PropertyIndex.ParameterDefinitionNamePrefix);
                        m_class.Add(prop); 
                    }
                    // Visible gets its own LightweightBooleanType, and PropertyIndex.Visible (6)
                    // is the only index its delegates respond to.
                    LightweightBooleanType.ValueDelegate get = (instanceData, propertyData, arrayIndex, propVal) => ECContentManagementModelBinder.GetBooleanDelegate(instanceData, propertyData, arrayIndex, propVal);
                    LightweightBooleanType.SetDelegate set = (instanceData, propertyData, arrayIndex, propVal, value) => ECContentManagementModelBinder.SetBooleanDelegate(instanceData, propertyData, arrayIndex, propVal, value);
                    LightweightBooleanType type = new LightweightBooleanType(get, set);
                    LightweightProperty visibleProp = new LightweightProperty(PROP_ContentManagementModel_Visible, type, PropertyIndex.Visible);
                    m_class.Add(visibleProp); 
    
    			}
                return m_class; 
            }
        }		
		

		private static string GetStringDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
			return "";
		}			
		
		private static void SetStringDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
		{
		}
			
        /// <summary>
        /// Maps each of the twelve forward relationship names to the matching holder property on
        /// the model; for example, ContentManagementModel__RoleNameSet followed forward returns
        /// RoleNameSetHolder. A matching name in the backward direction breaks out of the switch
        /// and, like an unknown name, returns null. The direct cast throws for an instance that is
        /// not a ContentManagementModel.
        /// </summary>
        private static IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;
            
            switch (relation.RelationshipClass.Name)
            {
                // A matched case returns at once; the break only runs when the direction is not
                // Forward.
                case "ContentManagementModel__CategoryNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).CategoryNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__CategoryObjectSettingsNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).CategoryObjectSettingsNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__CategoryAnnotationDefinitionNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).CategoryAnnotationDefinitionNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__CategoryAnnotationGroupNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).CategoryAnnotationGroupNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__CategoryRoleNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).CategoryRoleNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__CategoryLabelDefinitionNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).CategoryLabelDefinitionNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__ObjectSettingsNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).ObjectSettingsNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__RoleNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).RoleNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__GeometryAspectNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).GeometryAspectNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__AnnotationGroupNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).AnnotationGroupNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__AnnotationDefinitionNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).AnnotationDefinitionNameSetHolder;
                    }
                    break;
                case "ContentManagementModel__LabelDefinitionNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        return ((ContentManagementModel)instance).LabelDefinitionNameSetHolder;
                    }
                    break;

            }
            return objectHolder;
        }

        /// <summary>
        /// Mirror of GetObjectHolder: stores the holder in the same property for the same twelve
        /// forward relationships and leaves the model unchanged otherwise. When a relationship is
        /// added, both switches need a case with the same name; otherwise the holder can be written
        /// but not read back, or the reverse.
        /// </summary>
        private static void SetObjectHolder(Object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                
                case "ContentManagementModel__CategoryNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).CategoryNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__CategoryObjectSettingsNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).CategoryObjectSettingsNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__CategoryAnnotationDefinitionNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).CategoryAnnotationDefinitionNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__CategoryAnnotationGroupNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).CategoryAnnotationGroupNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__CategoryRoleNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).CategoryRoleNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__CategoryLabelDefinitionNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).CategoryLabelDefinitionNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__ObjectSettingsNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).ObjectSettingsNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__RoleNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).RoleNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__GeometryAspectNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).GeometryAspectNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__AnnotationGroupNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).AnnotationGroupNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__AnnotationDefinitionNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).AnnotationDefinitionNameSetHolder = holder;
                    }
                    break;
                
                case "ContentManagementModel__LabelDefinitionNameSet":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward) 
                    {
                        ((ContentManagementModel)instance).LabelDefinitionNameSetHolder = holder;
                    }
                    break;

            }
        }

		/// <summary>
		/// For PropertyIndex.Visible the value is written to IsDisplayable; the five string indices
		/// and any other value fall through without a write. "as" gives null for an instance that
		/// is not a ContentManagementModel, so the write would then throw NullReferenceException.
		/// </summary>
		private static void SetBooleanDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
		{
			PropertyIndex prop = (PropertyIndex)propertyData;		
			switch (prop)
			{
				case PropertyIndex.Visible:
					(instanceData as ContentManagementModel).IsDisplayable =  value;
					return;
			}					
		}
			
		/// <summary>
		/// Example: reading Visible passes index 6, so the switch returns IsDisplayable. An index
		/// without a case, such as CategoryNamePrefix (1), reads as false.
		/// </summary>
		private static bool GetBooleanDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
		{
			PropertyIndex prop = (PropertyIndex)propertyData;		
			switch (prop)
			{
				case PropertyIndex.Visible:
					return (instanceData as ContentManagementModel).IsDisplayable;
			}
			return false;
		}			
		
    }
}
