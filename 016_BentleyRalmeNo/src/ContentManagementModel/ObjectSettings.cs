using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// Object settings (a "feature definition"): the named settings entities are featurized with. It holds the
    /// application object settings of each provider (linear, surface, ...), the name prefix of the entities it makes,
    /// their item types and its parent category.
    /// </summary>
    public class ObjectSettings : NamedEntityEmbedded, ICategorized
    {
        private IObjectHolder m_parentCategoryHolder = new ObjectHolder();
        private IList m_applicationObjectSettingsList = new ArrayList();
        private CustomPropertiesProxy m_customPropertiesProxy = new LightCustomPropertiesProxy();
        private string m_description = string.Empty;
        private string m_namePrefix = string.Empty;
        private string m_itemTypes = string.Empty;
        private bool m_isDisplayable = true;

        protected ObjectSettings()
        {
        }

        internal static ObjectSettings Create()
        {
            return new ObjectSettings();
        }

        public string Description { get { return m_description; } set { m_description = value ?? string.Empty; } }

        /// <summary>The prefix of the names of the entities featurized with these settings.</summary>
        public string NamePrefix { get { return m_namePrefix; } set { m_namePrefix = value ?? string.Empty; } }

        /// <summary>The item types (library and name, "Library:Name" separated by ';') given to the entities.</summary>
        public string ItemTypes { get { return m_itemTypes; } set { m_itemTypes = value ?? string.Empty; } }

        /// <summary>Gets a value indicating whether entities with these settings are displayed.</summary>
        public bool IsDisplayable { get { return m_isDisplayable; } set { m_isDisplayable = value; } }

        /// <summary>The name without the category path (the part after the last '\').</summary>
        public string ShortName
        {
            get
            {
                string name = Name ?? string.Empty;
                int index = name.LastIndexOf('\\');
                return index < 0 ? name : name.Substring(index + 1);
            }
        }

        #region Category

        internal IObjectHolder ParentCategoryHolder { get { return m_parentCategoryHolder; } set { m_parentCategoryHolder = value; } }

        public Category ParentCategory { get { return m_parentCategoryHolder == null ? null : m_parentCategoryHolder.ObjectReference as Category; } }

        #endregion

        #region Application object settings

        internal IList ApplicationObjectSettingsList { get { return m_applicationObjectSettingsList; } set { m_applicationObjectSettingsList = value; } }

        public IEnumerable<ApplicationObjectSettings> ApplicationObjectSettings
        {
            get { return m_applicationObjectSettingsList.Cast<ApplicationObjectSettings>().Where(a => a != null); }
        }

        internal void AddApplicationObjectSettings(ApplicationObjectSettings applicationObjectSettings, string providerName)
        {
            if (applicationObjectSettings == null)
                return;
            applicationObjectSettings.ProviderName = providerName ?? string.Empty;
            applicationObjectSettings.ParentObjectSettingsHolder.ObjectReference = this;
            m_applicationObjectSettingsList.Add(applicationObjectSettings);
        }

        /// <summary>The application settings of the given type (or of a type derived from it).</summary>
        public T GetApplicationObjectSettings<T>() where T : ApplicationObjectSettings
        {
            return ApplicationObjectSettings.OfType<T>().FirstOrDefault();
        }

        /// <summary>The application settings of the given type, when the object settings hold them.</summary>
        public bool TryGetApplicationObjectSettings<T>(out T settings) where T : ApplicationObjectSettings
        {
            settings = GetApplicationObjectSettings<T>();
            return settings != null;
        }

        /// <summary>Whether one of the application settings has a provider for the given domain type.</summary>
        public bool ContainsApplicationDomainType(Type type)
        {
            foreach (ApplicationObjectSettings settings in ApplicationObjectSettings)
            {
                ApplicationObjectSettingsProvider provider = settings.Provider;
                if (provider != null && provider.DomainClass != null && (provider.DomainClass == type || type.IsSubclassOf(provider.DomainClass)))
                    return true;
            }
            return false;
        }

        #endregion

        #region Item types

        internal CustomPropertiesProxy CustomPropertiesProxy { get { return m_customPropertiesProxy; } }

        internal void SetCustomPropertiesProxy(CustomPropertiesProxy proxy)
        {
            m_customPropertiesProxy = proxy;
        }

        public IEnumerable<IECInstance> ItemTypeInstances
        {
            get { return m_customPropertiesProxy == null ? Enumerable.Empty<IECInstance>() : m_customPropertiesProxy.ItemTypeInstances; }
        }

        /// <summary>The item types named in ItemTypes, each with the instance holding its values where one is attached.</summary>
        public IEnumerable<ItemTypeInfo> ExtractItemTypeInfo()
        {
            var result = new List<ItemTypeInfo>();
            foreach (string entry in ItemTypes.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] parts = entry.Split(new[] { ':' }, 2);
                string library = parts.Length == 2 ? parts[0].Trim() : string.Empty;
                string name = (parts.Length == 2 ? parts[1] : parts[0]).Trim();
                IECInstance instance = ItemTypeInstances.FirstOrDefault(i => i.ClassDefinition != null && i.ClassDefinition.Name == name);
                result.Add(new ItemTypeInfo(library, name, instance));
            }
            return result;
        }

        #endregion

        #region Copy

        /// <summary>Copies the source settings' values and, for each of its application settings, the matching one's content.</summary>
        public void CopyFrom(IObjectTracker targetObjectSpace, ContentManagementModel targetModel, IObjectTracker libraryObjectSpace, ObjectSettings objectSettings)
        {
            if (objectSettings == null)
                return;
            Description = objectSettings.Description;
            NamePrefix = objectSettings.NamePrefix;
            ItemTypes = objectSettings.ItemTypes;
            IsDisplayable = objectSettings.IsDisplayable;
            if (objectSettings.CustomPropertiesProxy != null)
                m_customPropertiesProxy = objectSettings.CustomPropertiesProxy.GetCloneForDeepCopy() as CustomPropertiesProxy;
            foreach (ApplicationObjectSettings source in objectSettings.ApplicationObjectSettings)
            {
                ApplicationObjectSettings target = ApplicationObjectSettings.FirstOrDefault(a => a.GetType() == source.GetType());
                if (target == null && source.Provider != null)
                {
                    target = source.Provider.CreateApplicationObjectSettings();
                    AddApplicationObjectSettings(target, source.ProviderName);
                }
                if (target != null)
                    target.CopyFrom(targetObjectSpace, targetModel, libraryObjectSpace, source);
            }
        }

        #endregion
    }
}
