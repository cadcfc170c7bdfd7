/*
 * Keeps object settings by name. Add wraps the caller's ObjectSettingsFactory in the private
 * Factory adapter, which the base set uses to create the entity and read its suffix. Each new
 * entity gets the one application settings object the factory makes, tagged with the factory's
 * provider name.
 */
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>The object settings of the content-management model, by name.</summary>
    public class ObjectSettingsNameSet : NamedEntitySetEmbedding
    {
        protected ObjectSettingsNameSet()
        {
        }

        internal static ObjectSettingsNameSet Create()
        {
            return new ObjectSettingsNameSet();
        }

        /// <summary>Makes new object settings: their application settings and the provider's name.</summary>
        public abstract class ObjectSettingsFactory
        {
            public abstract ApplicationObjectSettings CreateApplicationObjectSettings();

            public abstract string ProviderName { get; }

            public abstract string Suffix { get; }
        }

        /// <summary>
        /// Adapts an ObjectSettingsFactory to INamedEntityFactory for the base set.
        /// </summary>
        private class Factory : INamedEntityFactory
        {
            private readonly ObjectSettingsFactory m_factory;

            public Factory(ObjectSettingsFactory factory)
            {
                m_factory = factory;
            }

            public INamedEntity CreateEntity()
            {
                ObjectSettings objectSettings = ObjectSettings.Create();
                // With a null factory, the new settings hold no application settings and the
                // suffix is empty.
                if (m_factory != null)
                    objectSettings.AddApplicationObjectSettings(m_factory.CreateApplicationObjectSettings(), m_factory.ProviderName);
                return objectSettings;
            }

            public string Suffix
            {
                get { return m_factory == null ? string.Empty : m_factory.Suffix; }
            }
        }

        public ObjectSettings Add(string name, ObjectSettingsFactory factory)
        {
            // The as cast yields null when the base set returns nothing or returns an entity of
            // another type.
            return base.Add(name, new Factory(factory)) as ObjectSettings;
        }

        public new ObjectSettings Get(string name)
        {
            return base.Get(name) as ObjectSettings;
        }
    }
}
