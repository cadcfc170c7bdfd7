using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.ResourceManager;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// The feature factory the entity factories use when the caller names none: a new feature gets the factory's object
    /// settings, custom properties and item types (when set).
    /// </summary>
    public class DefaultFeatureFactory : IFeatureFactory
    {
        private static readonly DefaultFeatureFactory s_instance = new DefaultFeatureFactory();
        private readonly List<ItemTypeInfo> m_itemTypes = new List<ItemTypeInfo>();

        /// <summary>A factory with nothing set: features are left as they are made.</summary>
        public static DefaultFeatureFactory Instance
        {
            get { return s_instance; }
        }

        public ObjectSettings ObjectSettings { get; set; }

        public CustomPropertiesProxy CustomProperties { get; set; }

        /// <summary>The item types every feature made gets (replacing the ones set before).</summary>
        public void SetItemTypesFromInfo(IEnumerable<ItemTypeInfo> itemTypes, StringLocalizerBase localizer)
        {
            m_itemTypes.Clear();
            if (itemTypes != null)
                m_itemTypes.AddRange(itemTypes);
        }

        public FeaturizedEntity CreateFeature(FeaturizedEntity entity)
        {
            if (entity == null)
                return null;
            if (ObjectSettings != null)
                entity.ObjectSettings = ObjectSettings;
            if (CustomProperties != null)
                entity.SetCustomPropertiesProxy(CustomProperties);
            foreach (ItemTypeInfo itemType in m_itemTypes)
                entity.AddItemType(itemType);
            return entity;
        }
    }
}
