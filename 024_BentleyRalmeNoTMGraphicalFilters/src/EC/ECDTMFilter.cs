/*
 * Builds the lightweight EC classes for filters, filter groups, their name sets and the group
 * model, and puts them into a schema. Each binder builds its class once, on the first read of
 * Class. The class derives from the matching generic binder's class and gets a Create factory. The
 * filter and group binders also attach properties. The get/set delegates of those properties pick
 * a field by switching on the PropertyIndex value stored with each property. The schema factory,
 * reached through the singleton model loader, adds the five classes and registers the filter model
 * manager's Register callback for library synchronization.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.TMGraphicalFiltersModel.EC
{
    using PropertyData = System.Object;

    public class ECDTMFilterBinder
    {
        #region  Class Lightweight bindings.

        /// <summary>
        /// Stays null until the first read of Class and is reused for every read after that.
        /// </summary>
        static private Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        static public LightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Reading the generic filter binder's Class here builds the base class before
                    // this one derives from it. DTMFilter.Create is the factory because the
                    // parameterless constructor is protected.
                    m_class = ModelLightweightClass.Create<DTMFilter>(Constants.CLASS_DTMFilter,
                                RalmeNo.GraphicalFiltersModel.EC.ECFilterBinder.Class, 
                                DTMFilter.Create);

                    LightweightStringType.ValueDelegate getStringProperty = ECDTMFilterBinder.GetStringDelegate;
                    LightweightStringType.SetDelegate setStringProperty = ECDTMFilterBinder.SetStringDelegate;

                    // One type object per value kind serves every property of that kind. The
                    // delegates tell properties apart only by the PropertyIndex passed to them as
                    // propertyData.
                    LightweightStringType stringPropertyType = new LightweightStringType(getStringProperty, setStringProperty);

                    LightweightInt32Type.ValueDelegate getInt32Property = ECDTMFilterBinder.GetInt32Delegate;
                    LightweightInt32Type.SetDelegate setInt32Property = ECDTMFilterBinder.SetInt32Delegate;

                    LightweightInt32Type int32PropertyType = new LightweightInt32Type(getInt32Property, setInt32Property);

                    LightweightBooleanType.ValueDelegate getBooleanProperty = ECDTMFilterBinder.GetBooleanDelegate;
                    LightweightBooleanType.SetDelegate setBooleanProperty = ECDTMFilterBinder.SetBooleanDelegate;

                    LightweightBooleanType booleanPropertyType = new LightweightBooleanType(getBooleanProperty, setBooleanProperty);
                    
                    // The third argument is stored as the property data, boxed as an object, and
                    // handed back to each delegate, which casts it to PropertyIndex.
                    LightweightProperty property = new LightweightProperty(PROP_DTMFilter_Description, stringPropertyType, PropertyIndex.Description);
                    m_class.Add(property);

                    property = new LightweightProperty(PROP_DTMFilter_FeatureType, int32PropertyType, PropertyIndex.FeatureType);
                    m_class.Add(property);

                    // After this step the class has three properties: the description as a string,
                    // the feature type as an Int32 and the link flag as a Boolean.
                    property = new LightweightProperty(PROP_DTMFilter_LinkFeatures,booleanPropertyType,PropertyIndex.LinkFeatures);
                    m_class.Add(property);
                }

                return m_class;
            }
        }

        #endregion
        #region  Property Values Get/Set methods.

        /// <summary>
        /// Each value here must match the third argument given to a LightweightProperty above,
        /// because the delegates switch on it.
        /// </summary>
        enum PropertyIndex
        {
            Description = 1,
            FeatureType = 2,
            SourceObjectKey = 3,
            LinkFeatures = 4
        }

        /// <summary>
        /// These are the names exposed in the schema, and they differ from the C# names. For
        /// example, Description is published as FilterDescription.
        /// </summary>
        private const string PROP_DTMFilter_Description = "FilterDescription";
        private const string PROP_DTMFilter_FeatureType  = "FilterFeatureType";
        private const string PROP_DTMFilter_LinkFeatures = "LinkFeatures"; 

        /// <summary>
        ///  Static callback functions to get and set values of properties.
        /// </summary>
        static string GetStringDelegate(Object instanceData, PropertyData propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            DTMFilter filter = instanceData as DTMFilter;

            // Unboxes the index stored when the property was added. Any index other than
            // Description falls through to the empty string below.
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.Description:
                    return filter.Description;
            }

            return "";
        }
        static void SetStringDelegate(Object instanceData, PropertyData propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            DTMFilter filter = instanceData as DTMFilter;

            // Indexes other than Description match no case, so a set on them leaves the filter
            // unchanged.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Description:
                    filter.Description = value;
                    break;

            }
        }
        static int GetInt32Delegate(Object instanceData, PropertyData propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            DTMFilter filter = instanceData as DTMFilter;
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.FeatureType:
                    // The schema sees the feature type as its underlying integer, not as its enum
                    // name.
                    return Convert.ToInt32(filter.FeatureType);
            }
            return 0;
        }
        static void SetInt32Delegate(Object instanceData, PropertyData propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            DTMFilter filter = instanceData as DTMFilter;
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.FeatureType:
                    // Casting an int to an enum does not check the range, so any integer is stored
                    // as given.
                    filter.FeatureType = (SurfaceFeatureType)value;
                    break;
            }
        }

        static bool GetBooleanDelegate(Object instanceData, PropertyData propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            DTMFilter filter = instanceData as DTMFilter;
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.LinkFeatures:
                    return filter.LinkFeatures;
            }
            // False is returned for every index except LinkFeatures.
            return false;
        }
        static void SetBooleanDelegate(Object instanceData, PropertyData propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            DTMFilter filter = instanceData as DTMFilter;
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.LinkFeatures:
                    filter.LinkFeatures = value;
                    break;
            }
        }
        #endregion

    };
    
    /// <summary>
    /// Adds no properties. It only derives a named class from the generic filter name set class,
    /// with DTMFilterNameSet.Create as the factory.
    /// </summary>
    public class ECDTMFilterNameSetBinder
    {
        #region  Class Lightweight bindings.

        static private Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
            static public LightweightClass Class
            {
                get
                {
                    if (m_class == null)
                    {
                       m_class = ModelLightweightClass.Create<DTMFilterNameSet>(Constants.CLASS_DTMFilterNameSet,
                                 RalmeNo.GraphicalFiltersModel.EC.ECFilterNameSetBinder.Class,
                                 DTMFilterNameSet.Create);
                    }
                    return m_class;
                }
            }
            #endregion
    };

    /// <summary>
    /// Binds DTMFilterGroup with one string property, FilterGroupDescription, which is read and
    /// written through the delegates below.
    /// </summary>
    public class ECDTMFilterGroupBinder
    {
        #region  Class Lightweight bindings.

        static private Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        static public LightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<DTMFilterGroup>(Constants.CLASS_DTMFilterGroup,
                                RalmeNo.GraphicalFiltersModel.EC.ECFilterGroupBinder.Class,
                                DTMFilterGroup.Create);

                    LightweightStringType.SetDelegate setStringProperty = ECDTMFilterGroupBinder.SetStringDelegate;
                    // The getter method group converts implicitly to the delegate type. This has
                    // the same effect as the named local used for the setter.
                    LightweightStringType stringPropertyType = new LightweightStringType(GetStringDelegate, setStringProperty);

                    LightweightProperty property = new LightweightProperty(PROP_DTMFilterGroup_Description, stringPropertyType, PropertyIndex.FilterGroupDescription);
                    m_class.Add(property);
                }

                return m_class;
            }
        }

        #endregion
        #region  Property Values Get/Set methods.

        /// <summary>
        /// There is only one index, so each delegate switch has a single case.
        /// </summary>
        enum PropertyIndex
        {
            FilterGroupDescription = 1
        }

        private const string PROP_DTMFilterGroup_Description = "FilterGroupDescription";

        /// <summary>
        ///  Static callback functions to get and set values of properties.
        /// </summary>
        static string GetStringDelegate(Object instanceData, PropertyData propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            DTMFilterGroup filter = instanceData as DTMFilterGroup;

            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
            {
                case PropertyIndex.FilterGroupDescription:
                    return filter.Description;
            }

            // Any index other than FilterGroupDescription yields the empty string.
            return "";
        }

        static void SetStringDelegate(Object instanceData, PropertyData propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            DTMFilterGroup filter = instanceData as DTMFilterGroup;

            switch ((PropertyIndex)propertyData)
            {
                // Other indexes are ignored, so the description changes only through this case.
                case PropertyIndex.FilterGroupDescription:
                    filter.Description = value;
                    break;

            }
        }
        #endregion


    };
    
    /// <summary>
    /// Binds DTMFilterGroupModel as a class derived from the generic filter group model class, with
    /// no extra properties.
    /// </summary>
    public class ECDTMFilterGroupModelBinder
    {
        #region  Class Lightweight bindings.

        static private Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
            static public LightweightClass Class
            {
                get
                {
                    if (m_class == null)
                    {
                    m_class     = ModelLightweightClass.Create<DTMFilterGroupModel> (Constants.CLASS_DTMFilterGroupModel, 
                                    RalmeNo.GraphicalFiltersModel.EC.ECFilterGroupModelBinder.Class,
                                    DTMFilterGroupModel.Create);
                    }
                    return m_class;
                }
            }
            #endregion    
    };

    /// <summary>
    /// The attribute ties this loader to the generic filter group model loader type. The base
    /// ModelLoader receives this loader's schema factory.
    /// </summary>
    [Bentley.RalmeNo.DomainModel.ModelExtensionLoaderAttribute(ModelName = typeof(Bentley.RalmeNo.GraphicalFiltersModel.EC.FilterGroupModelLoader))]
        public class DTMFilterGroupModelModelLoader : Bentley.RalmeNo.Model.ModelLoader
        {
            static private DTMFilterGroupModelModelLoader s_instance = null;
            /// <summary>
            /// Creates the instance on the first call and returns that same instance afterwards.
            /// </summary>
            public static DTMFilterGroupModelModelLoader GetInstance()
            {
                if (s_instance == null)
                {
                    s_instance = new DTMFilterGroupModelModelLoader();
                }
                return s_instance;
            }

            private DTMFilterGroupModelModelLoader()
                : base(new DTMFilterGroupModelSchemaFactory())
            {
            }
        }

    public class DTMFilterGroupModelSchemaFactory : Model.CivilSchemaBuilder
    {
        /// <summary>
        /// A fixed revision that is passed, together with the schema name, to the base builder.
        /// </summary>
        static private DomainModel.DomainSchemaBuilder.SchemaRevision TM_GRAFICALFILTERS_SCHEMA_REVISION = new DomainModel.DomainSchemaBuilder.SchemaRevision(48, 1);

        #region Initialize the Schema

        internal DTMFilterGroupModelSchemaFactory()
            : base("DTMFilterGroups", TM_GRAFICALFILTERS_SCHEMA_REVISION)
        {
        }

        /// <summary>
        /// The base builder calls this to fill its Schema, and it forwards the work to Initialize.
        /// </summary>
        protected override void InitializeSchema()
        {
            this.Initialize(this.Schema);
        }

        /// <summary>
        /// Classes are added first, then relationships. After that the manager's Register method is
        /// recorded under the manager's type name. The manager instance is only created when that
        /// callback runs, not here.
        /// </summary>
        private void Initialize(IECSchema schema)
        {
            this.AddDomainClasses(schema);
            this.AddRelationships(schema);

            Model.DgnLibSyncronizerManager.Instance.Register(typeof(DTMFilterModelManager).ToString(), new Model.DgnLibSyncronizerManager.Registration(DTMFilterModelManager.Register));
        }

        private void AddDomainClasses(IECSchema schema)
        {
            // Reading each binder's Class builds that class if it has not been built yet, so all
            // five classes exist once this method returns.
            schema.AddClass(ECDTMFilterGroupModelBinder.Class);
            schema.AddClass(ECDTMFilterGroupNameSetBinder.Class);
            schema.AddClass(ECDTMFilterNameSetBinder.Class);
            schema.AddClass(ECDTMFilterGroupBinder.Class);
            schema.AddClass(ECDTMFilterBinder.Class);
        }

        /// <summary>
        /// Adds no relationships, so the schema holds only the five classes above.
        /// </summary>
        private void AddRelationships(IECSchema schema)
        {
        }

        #endregion
    }
}
