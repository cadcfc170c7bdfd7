using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Model
{
	/// <summary>
	/// Featurized entity defines an entity that can have geometry aspect assigned and may be an owner for sub elements
	/// </summary>
    public abstract class FeaturizedEntity : NamedEntityReferenced, ISyncId
    {
		#region AspectRuleMembers
		/// <summary>
		/// Created on first AddItemType or AddECXAttribute; stays null until then.
		/// </summary>
		private CustomPropertiesProxy m_customPropertiesProxy;
		private bool m_requiresCivilAttribute;

        /// <summary>
        /// Excluded from copying so that a copy never shares this entity's SyncId.
        /// </summary>
        [DoNotCopy]
		private SyncId m_syncId = SyncId.Empty;

        private IObjectHolder m_geometryAspectRuleHolder = new ObjectHolder();
        private IObjectHolder m_objectSettingsRuleHolder = new ObjectHolder();
        private IObjectHolder m_representationOf = new ObjectHolder();
        private IList m_representations = new ArrayList();
        private IList m_annotationProcessingGroups = new ArrayList();

		private bool m_requiresCivilHandler = true;
        #endregion

        /// <summary>
        /// Constructs an instance of featurized entity
        /// </summary>
        /// <param name="assignNewSyncId"></param>
        protected FeaturizedEntity(bool assignNewSyncId)
        {
            // When false the SyncId stays SyncId.Empty until SetSyncId is called.
            if (assignNewSyncId) m_syncId = SyncId.NewSyncId();
        }

        /// <summary>
        /// Gets the application feature definition type handled by this entity
        /// </summary>
        public abstract Type ApplicationFeatureDefinitionType { get; }

        internal IObjectHolder GeometryAspectRuleHolder
        {
            get { return m_geometryAspectRuleHolder; }
            set { m_geometryAspectRuleHolder = value; }
        }

        internal IObjectHolder ObjectSettingsRuleHolder
        {
            get { return m_objectSettingsRuleHolder; }
            set { m_objectSettingsRuleHolder = value; }
        }

        internal IObjectHolder RepresentationOfHolder
        {
            get { return m_representationOf; }
            set { m_representationOf = value; }
        }

        internal IList RepresentationList
        {
            get { return m_representations; }
            set { m_representations = value; }
        }

        internal IList AnnotationProcessingGroupList
        {
            get { return m_annotationProcessingGroups; }
            set { m_annotationProcessingGroups = value; }
        }

        /// <summary>
        /// Get ObjectSettings  (if any configured)
        /// </summary>
        public ObjectSettings ObjectSettings
        {
            get
            {
                ObjectSettingsRule rule = ObjectSettingsRule;
                if (rule != null)
                    return rule.ObjectSettings;
                return null;
            }
            set { SetObjectSettings(value); }
        }

        /// <summary>
        /// Get GeometryAspect (if configured)
        /// </summary>
        public GeometryAspect GeometryAspect
        {
            get
            {
                GeometryAspectRule rule = GeometryAspectRule;
                if (rule != null)
                    return rule.GeometryAspect;
                return null;
            }
        }

        /// <summary>
        /// Get GeometryAspectRule (if any configured)
        /// </summary>
        private GeometryAspectRule GeometryAspectRule => m_geometryAspectRuleHolder.ObjectReference as GeometryAspectRule;

        /// <summary>
        /// Get the FeaturizedEntity for which this is the representation
        /// </summary>
        public FeaturizedEntity RepresentationOf => m_representationOf.ObjectReference as FeaturizedEntity;

        /// <summary>
        /// Set the FeaturizedEntity for which this entity is the representation of
        /// </summary>
        /// <param name="featurizedEntity"></param>
        public void SetRepresentionOf(FeaturizedEntity featurizedEntity)
        {
            m_representationOf.ObjectReference = featurizedEntity;
        }

        /// <summary>
        /// Gets the list of other FeaturizedEntity objects that represent this instance
        /// </summary>
        /// <remarks>
        /// <para>Note that the representation list is not persistent, so this method will always return an empty list for an instance that is
        /// loaded from persistence.  This method is always effective immediately after creating a FeaturizedEntity object.</para>
        /// </remarks>
        /// <returns>
        /// The list of other FeaturizedEntity objects that represent this instance.
        /// </returns>
        public IEnumerable<FeaturizedEntity> GetRepresentations()
        {
            foreach (FeaturizedEntity featurizedEntity in m_representations)
            {
                if (featurizedEntity != null)
                    yield return featurizedEntity;
            }
        }

        private IEnumerable<RalmeNo.ContentManagementModel.AnnotationProcessingGroup> AnnotationProcessingGroups
        {
            get
            {
                foreach (RalmeNo.ContentManagementModel.AnnotationProcessingGroup annotationProcessingGroup in m_annotationProcessingGroups)
                {
                    if (annotationProcessingGroup != null)
                        yield return annotationProcessingGroup;
                }
            }
        }

        /// <summary>
        /// Gets the AnnotationProcessingGroup associated with this instance
        /// </summary>
        /// <param name="modelTag">Specifies the scan-model</param>
        /// <returns>
        /// The AnnotationProcessingGroup given the model tag.
        /// </returns>
        public IEnumerable<RalmeNo.ContentManagementModel.AnnotationProcessingGroup> GetAnnotationProcessingGroups(uint modelTag)
        {
            foreach (RalmeNo.ContentManagementModel.AnnotationProcessingGroup annotationProcessingGroup in AnnotationProcessingGroups)
            {
                if (annotationProcessingGroup != null && (annotationProcessingGroup.ModelTag == modelTag))
                    yield return annotationProcessingGroup;
            }
        }

        /// <summary>
        /// Gets the AnnotationProcessingGroup associated with this instance
        /// </summary>
        /// <param name="grp">Specifies the annotation group</param>
        /// <param name="modelTag">Specifies the scan-model</param>
        /// <returns>
        /// AnnotationProcessingGroup that matches the annotation group and scan-model.
        /// </returns>
        public RalmeNo.ContentManagementModel.AnnotationProcessingGroup GetAnnotationProcessingGroup(AnnotationGroup grp, uint modelTag)
        {
            foreach (RalmeNo.ContentManagementModel.AnnotationProcessingGroup annotationProcessingGroup in AnnotationProcessingGroups)
            {
                if (annotationProcessingGroup.ModelTag == modelTag && annotationProcessingGroup.AnnotationGroup == grp)
                    return annotationProcessingGroup;
            }
            return null;
        }

        /// <summary>
        /// Determine if featurizedEntity is this instance or a representation of this instance
        /// </summary>
        /// <param name="featurizedEntity"></param>
        /// <returns></returns>
        public bool IsRepresentationOf(FeaturizedEntity featurizedEntity)
        {
            // Follows the RepresentationOf chain upward, so an entity counts as a representation
            // of any of its ancestors. A cycle in the chain would recurse without end.
            if (featurizedEntity == this)
                return true;

            if (RepresentationOf != null)
            {
                if (RepresentationOf.IsRepresentationOf(featurizedEntity))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Gets the featurized entity that defines object setting and geometry aspect properties to be used by this instance.
        /// </summary>
        protected virtual FeaturizedEntity GetFeatureProvider()
        {
            return RepresentationOf;
        }

        /// <summary>
        /// Gets the featurized entity that defines object setting and
        /// geometry aspect properties to be used by this instance.
        /// </summary>
        public FeaturizedEntity FeatureProvider
        {
            get { return GetFeatureProvider(); }
        }

        /// <summary>
        /// Gets the top-most feature provider whose FeatureProvider property is null.
        /// </summary>
        /// <returns>The top-most feature provider</returns>
        public FeaturizedEntity GetRootFeatureProvider()
        {
            // Returns null when this entity has no provider, not this entity itself.
            FeaturizedEntity featureProvider = FeatureProvider;

            while ((featureProvider != null) && (featureProvider.FeatureProvider != null))
                featureProvider = featureProvider.FeatureProvider;

            return featureProvider;
        }

        /// <summary>
        /// Sets the GeometryAspect for this entity
        /// </summary>
        /// <param name="geometryAspect"></param>
        public void SetGeometryAspect(GeometryAspect geometryAspect)
        {
            // No rule yet: one is created only for a non-null aspect. An existing rule gets the
            // new aspect, or is dropped on null.
            if (m_geometryAspectRuleHolder.ObjectReference == null && geometryAspect != null)
            {
                GeometryAspectRule aspectRule = new GeometryAspectRule(geometryAspect, this);
                m_geometryAspectRuleHolder.ObjectReference = aspectRule;
            }
            else if (m_geometryAspectRuleHolder.ObjectReference != null)
            {
                if (geometryAspect != null)
                {
                    (m_geometryAspectRuleHolder.ObjectReference as GeometryAspectRule).GeometryAspect = geometryAspect;
                }
                else
                {
                    m_geometryAspectRuleHolder.ObjectReference = null; ;
                }
            }
        }

        /// <summary>
        /// Falls back up the provider chain until an entity with its own rule is found.
        /// </summary>
        private ObjectSettingsRule ObjectSettingsRule
        {
            get
            {
                if (ObjectSettingsRuleDirect != null)
                    return ObjectSettingsRuleDirect;

                FeaturizedEntity entity = GetFeatureProvider();
                if (entity != null)
                    return entity.ObjectSettingsRule;

                return null;
            }
        }

        /// <summary>
        /// Method to get the object setting from this element only rather then the parent.
        /// </summary>
        public ObjectSettingsRule ObjectSettingsRuleDirect
        {
            get
            {
                if (m_objectSettingsRuleHolder.ObjectReference != null)
                    return m_objectSettingsRuleHolder.ObjectReference as ObjectSettingsRule;

                return null;
            }
        }
        
		/// <summary>
		///     Sets the object settings on the feature provider, or on this entity if there is none, and updates the geometry aspect.
		/// </summary>
		/// <param name="objectSettings"> object settings to apply </param>
		protected virtual void SetObjectSettings(ObjectSettings objectSettings)
        {
            // When a provider exists, the settings go to the provider, never to this entity, and
            // nothing is stored locally.
            FeaturizedEntity entity = GetFeatureProvider();
            if (entity != null)
            {
                entity.ObjectSettings = objectSettings;
            }
            else if (m_objectSettingsRuleHolder.ObjectReference == null && objectSettings != null)
            {
                ObjectSettingsRule rule = new ObjectSettingsRule(objectSettings);
                m_objectSettingsRuleHolder.ObjectReference = rule;
            }
            else if (m_objectSettingsRuleHolder.ObjectReference != null)
            {
                if (objectSettings != null)
                {
                    (m_objectSettingsRuleHolder.ObjectReference as ObjectSettingsRule).ObjectSettings = objectSettings;
                }
                else
                {
                    m_objectSettingsRuleHolder.ObjectReference = null; ;
                }
            }

            // Now update the geometry aspect
            SetGeometryAspectFromObjectSetting();
        }

		/// <summary>
		/// Applies the geometry aspect defined by the object settings to this entity and its sub elements.
		/// </summary>
		internal void SetGeometryAspectFromObjectSetting()
        {
            if (ObjectSettings != null && ApplicationFeatureDefinitionType != null)
            {
                foreach (ApplicationObjectSettings app in ObjectSettings.ApplicationObjectSettingsList)
                {
                    if (app.IsProviderLoaded)
                    {
                        if (null != ApplicationFeatureDefinitionType)
                        {
                            // Also accepts settings for the type of the entity this one
                            // represents, but only when this entity has no settings of its own.
                            if (ApplicationFeatureDefinitionType.IsAssignableFrom(app.GetType()) ||
                                (ObjectSettingsRuleDirect == null && RepresentationOf != null && null != RepresentationOf.ApplicationFeatureDefinitionType && RepresentationOf.ApplicationFeatureDefinitionType.IsAssignableFrom(app.GetType())) )
                            {
                                app.SetAspectForEntity(this);
                            }
                        }
                    }
                }

                SetGeometryAspectToFeaturizedEntitySubElements();
            }
            else
            {
                // Without settings or a feature type, the aspect is cleared so no stale aspect is
                // left behind.
                SetGeometryAspect(null);
                SetGeometryAspectToFeaturizedEntitySubElements();
            }
        }

        /// <summary>
        /// Sets the geometry aspect for all sub elements.
        /// </summary>
        protected virtual void SetGeometryAspectToFeaturizedEntitySubElements()
        {
            //no operation.
        }

        #region ItemTypeRegion
        /// <summary>
        /// Adds item-type instance
        /// </summary>
        /// <param name="value">item-type instance</param>
        public void AddItemType(IECInstance value)
        {
            if (value == null)
            {
                return;
            }

            if (m_customPropertiesProxy == null)
            {
                // AllowItemType is passed as the filter, so derived classes can reject item types
                // here.
                m_customPropertiesProxy = new LightCustomPropertiesProxy(value, AllowItemType);
            }
            else
            {
                m_customPropertiesProxy.SetCustomPropertiesInternal(value, AllowItemType);
            }
        }

        internal void CleanItemTypes()
        {
            if (m_customPropertiesProxy != null)
            {
                m_customPropertiesProxy.CleanItemTypes();
            }
        }

        /// <summary>
        /// Determines whether this entity is allowed to have the specifed item type.
        /// </summary>
        /// <param name="itemType">ECInstance object for item type</param>
        /// <returns></returns>
        protected virtual bool AllowItemType(IECInstance itemType)
        {
            return true;
        }

        /// <summary>
        /// Add item type
        /// </summary>
        /// <param name="itemType"></param>
        public void AddItemType(ItemTypeInfo itemType)
        {
            if (itemType == null)
            {
                return;
            }

            // A fresh library instance is used; values from itemType.ECInstance are copied onto
            // it, and if the library lookup returns null nothing is added.
            IECInstance itemTypeInstance = ItemTypeManager.Instance.GetItemTypeECInstance(itemType.Library, itemType.Name);

            if (itemTypeInstance != null)
            {
                if (itemType.ECInstance != null)
                {
                    ModelLightweightClass.CopyPropertyValues(itemTypeInstance, itemType.ECInstance);
                }
                AddItemType(itemTypeInstance);
            }
        }
        #endregion

        #region ECXAttributeRegion
        /// <summary>
        /// Adds custom ECXAttribute instance
        /// </summary>
        /// <param name="value">instance</param>
        public void AddECXAttribute(IECInstance value)
        {
            if (value == null)
            {
                return;
            }

            if (m_customPropertiesProxy == null)
            {
                m_customPropertiesProxy = new LightCustomPropertiesProxy();
            }

            m_customPropertiesProxy.SetECXAttributeInstanceInternal(value);
        }

        /// <summary>
        /// Add a cusotm ECXAttribute instance based on the class name
        /// </summary>
        /// <param name="libraryName"></param>
        /// <param name="className"></param>
        /// <returns> The newly created extension</returns>
        /// <exception cref="Exception">
        /// When the requested class does not exist in the ECXAttributes schema
        /// </exception>
        internal IECInstance AddECXAttribute(string libraryName, string className)
        {
            // Returns the existing attribute if one exists, so repeated calls do not create
            // duplicates.
            IECInstance ecInst = GetECXAttributeInstance(libraryName, className);

            if (ecInst == null)
            {
                ecInst = ECPropertyExtensionManager.Instance.GetECInstance(libraryName, className);

                // Set the instance as attribute to this element
                AddECXAttribute(ecInst);
            }
            return ecInst;
        }

        /// <summary>
        /// Get all item type ECInstances
        /// </summary>
        public IEnumerable<IECInstance> ItemTypeInstances
        {
            get
            {
                if ((m_customPropertiesProxy != null) && (m_customPropertiesProxy.ItemTypeInstances != null))
                {
                    foreach (IECInstance instance in m_customPropertiesProxy.ItemTypeInstances)
                    {
                        yield return instance;
                    }
                }
            }
        }

        /// <summary>
        /// Determine if entity has an item-type of the specified class
        /// </summary>
        /// <param name="ecClass">ECClass defining item-type</param>
        /// <returns></returns>
        public bool ContainsItemTypeOfType(IECClass ecClass)
        {
            if(m_customPropertiesProxy != null)
            {
                if(m_customPropertiesProxy.ContainsItemTypeOfType(ecClass))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Get ECExtensions ECInstances
        /// </summary>
        public IEnumerable<IECInstance> ECXAttributeInstances
        {
            get
            {
                if ((m_customPropertiesProxy != null) && (m_customPropertiesProxy.ECXAttributeInstances != null))
                {
                    foreach (IECInstance instance in m_customPropertiesProxy.ECXAttributeInstances)
                    {
                        yield return instance;
                    }
                }
            }
        }

        /// <summary>
        /// Add to clone
        /// </summary>
        /// <param name="from"></param>
        protected void CopyToClone(FeaturizedEntity from)
        {
            foreach (IECInstance instance in ItemTypeInstances)
            {
                from.AddItemType(CustomPropertiesProxy.CloneInstance(instance));
            }
            foreach (IECInstance extensionInstance in ECXAttributeInstances)
            {
                from.AddECXAttribute(CustomPropertiesProxy.CloneInstance(extensionInstance));
            }
        }

        /// <summary>
        /// Get ECInstance corresponding to the given library
        /// </summary>
        /// <param name="libraryName"></param>
        /// <returns> The ECInstance of the itemtype from the given library; returns null if not found</returns>
        public IECInstance GetItemTypeInstanceFromLibrary(string libraryName)
        {
            foreach (IECInstance instance in ItemTypeInstances)
            {
                // Returns the first item type whose schema Name matches, unlike
                // GetItemTypeInstance, which compares display labels.
                if (instance.ClassDefinition.Schema.Name == libraryName)
                {
                    return instance;
                }
            }
            return null;
        }

        /// <summary>
        /// This function will return the instance of item type corresponding to an ECClass
        /// from specified by libraryName (DisplayLabel of its corresponding ECSchema) and className
        /// which is the DisplayLabel of the ECClass.
        /// </summary>
        /// <param name="libraryName"></param>
        /// <param name="className"></param>
        /// <returns>Returns IECInstance representation of item type</returns>
        internal IECInstance GetItemTypeInstance(string libraryName, string className)
        {
            foreach (var itemInstance in this.ItemTypeInstances)
            {
                if (itemInstance.ClassDefinition.Schema.DisplayLabel == libraryName &&
                    itemInstance.ClassDefinition.DisplayLabel == className)
                {
                    return itemInstance;
                }
            }

            return null;
        }

        /// <summary>
        /// This function will return the instance of extension corresponding to an ECClass
        /// from specified by libraryName (Name of its corresponding ECSchema) and className
        /// which is the Name of the ECClass.
        /// </summary>
        /// <param name="libraryName"></param>
        /// <param name="className"></param>
        /// <returns>Returns IECInstance representation of extension</returns>
        public IECInstance GetECXAttributeInstance(string libraryName, string className)
        {
            // Extension schemas are looked up with the fixed "CifPropertyExtension_" prefix, so
            // library "X" matches schema "CifPropertyExtension_X".
            string expectedSchemaName = "CifPropertyExtension_" + libraryName;

            foreach (var extensionInstance in this.ECXAttributeInstances)
            {
                if (extensionInstance.ClassDefinition.Schema.Name == expectedSchemaName &&
                    extensionInstance.ClassDefinition.Name == className)
                {
                    return extensionInstance;
                }
            }

            return null;
        }
        #endregion

        internal void SetCustomPropertiesProxy(CustomPropertiesProxy proxy)
        {
            m_customPropertiesProxy = proxy;
        }

        /// <summary>
        /// Gets custom properties proxy to store item-types and ECXAttributes.
        /// </summary>
        protected internal CustomPropertiesProxy CustomPropertiesProxy
        {
            get { return m_customPropertiesProxy; }
        }

        /// <summary>
		/// should only be used in case CMfx2 will not be able to identify this feature and its support as feature.RequiresCifAttribute will force CMfx2 to keep track on it.
		/// </summary>
		public bool RequiresCivilHandler
        {
            get { return m_requiresCivilHandler; }
            protected internal set { m_requiresCivilHandler = value; }
        }

        /// <summary>
		/// should only be used in case CMfx2 will not be able to identify this feature and its support as feature. Then this property forces CMfx2 to keep track on it.
		/// CMfx2 won't change the value of this property only return it RequiresCivilHandler did not force this to true
		/// </summary>
		public bool RequiresCivilAttribute
        {
            // While RequiresCivilHandler is true this reads true whatever was stored, and the
            // setter ignores writes.
            get { return m_requiresCivilHandler || m_requiresCivilAttribute; }
            set
            {
                if (!m_requiresCivilHandler)
                    m_requiresCivilAttribute = value;
            }
        }

        /// <summary>
        /// Get the synchronization identifier (SyncId) for this instance
        /// </summary>
        public SyncId SyncId => m_syncId;

        /// <summary>
        /// Set the synchronization identifier for this instance
        /// </summary>
        public void SetSyncId(SyncId syncId)
        {
            SyncId.VerifySyncIdToBeAssigned(syncId);
            m_syncId = syncId;
        }

        /// <summary>
        /// Determines whether the given application object settings provider may modify the ObjectSettings and related rules of this entity.
        /// </summary>
        /// <param name="wannabe"></param>
        /// <returns></returns>
        public virtual bool AllowModification(ApplicationObjectSettingsProvider wannabe)
        {
            return true;
        }
    }
}
