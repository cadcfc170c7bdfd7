/*
 * Base for providers that describe one domain class's object settings. Identity and category
 * members are abstract, while creating settings, featurizing and the option flags have virtual
 * defaults. IsSupportedEntity builds on GetSupportedEntityTypes, so a subclass that only lists its
 * types gets the type check without overriding it. The nested HardcodedCategory carries a
 * category's name, display name, icon, order and subcategory lists.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// Provides the application part of the object settings for one domain class (linear entities, surfaces, ...):
    /// creates its ApplicationObjectSettings, says which entities it featurizes and describes the category the
    /// settings are filed under. Registered with ContentManagementProviders.
    /// </summary>
    public abstract class ApplicationObjectSettingsProvider
    {
        /// <summary>A category the providers fix (its name, display name, icon and order, and its subcategories).</summary>
        public class HardcodedCategory
        {
            /// <summary>
            /// Null lists become empty ones and DisplayName starts as the name; HasSubcategories
            /// follows Subcategories, so a list of one name gives true and null gives false.
            /// </summary>
            public HardcodedCategory(string name, List<SchemaNameClassNamePair> subcategoriesTarget, List<string> subcategories, List<string> hardcodedSubcategories, string iconName, uint categoryOrder)
            {
                Name = name;
                DisplayName = name;
                SubcategoriesTarget = subcategoriesTarget ?? new List<SchemaNameClassNamePair>();
                Subcategories = subcategories ?? new List<string>();
                HardcodedSubcategories = hardcodedSubcategories ?? new List<string>();
                IconName = iconName;
                CategoryOrder = categoryOrder;
                HasSubcategories = Subcategories.Count > 0;
            }

            /// <summary>
            /// Chains with null lists, so all three lists are empty, then overwrites DisplayName
            /// and HasSubcategories; HasSubcategories can thus be true with no names listed.
            /// </summary>
            public HardcodedCategory(string name, string displayName, string iconName, uint categoryOrder, bool hasSubcategories)
                : this(name, null, null, null, iconName, categoryOrder)
            {
                DisplayName = displayName;
                HasSubcategories = hasSubcategories;
            }

            public string Name { get; private set; }
            public string DisplayName { get; set; }
            public List<SchemaNameClassNamePair> SubcategoriesTarget { get; private set; }
            public List<string> Subcategories { get; private set; }
            public List<string> HardcodedSubcategories { get; private set; }
            public string IconName { get; private set; }
            public uint CategoryOrder { get; private set; }
            public bool HasSubcategories { get; private set; }
        }

        public abstract Type DomainClass { get; }

        public abstract string Name { get; }

        public abstract string DisplayName { get; }

        public abstract string Description { get; }

        public abstract string IconName { get; }

        public abstract uint CategoryOrder { get; }

        /// <summary>
        /// Defaults to Name, so overriding only Name changes both.
        /// </summary>
        public virtual string XmlName { get { return Name; } }

        public abstract IList<Type> GetSupportedEntityTypes();

        /// <summary>
        /// The default makes no settings, so callers get null unless a subclass overrides this.
        /// </summary>
        public virtual ApplicationObjectSettings CreateApplicationObjectSettings()
        {
            return null;
        }

        /// <summary>Whether an entity may be featurized by the given object settings: its type is one the provider supports.</summary>
        public virtual bool IsSupportedEntity(Entity entity, ObjectSettings objectSettings)
        {
            // A null entity is never supported; the base check ignores objectSettings.
            if (entity == null)
                return false;
            // IsInstanceOfType also accepts subclasses, so listing a base type admits every entity
            // derived from it; the list is fetched anew on each call.
            foreach (Type type in GetSupportedEntityTypes())
                if (type.IsInstanceOfType(entity))
                    return true;
            return false;
        }

        /// <summary>
        /// The default featurizes nothing and reports false.
        /// </summary>
        public virtual bool FeaturizeEntity(Entity entity, string namePrefix, IFeatureFactory featureFactory, IObjectSpace objectspace)
        {
            return false;
        }

        public virtual bool AllowAutoAnnotation { get { return false; } }

        public virtual bool DisplayInSetFeatureDialog { get { return true; } }

        public virtual bool AllowNoFeatureDefinition { get { return true; } }

        /// <summary>
        /// Each call returns a new empty list, so items a caller adds to it are not kept.
        /// </summary>
        public virtual List<string> Subcategories { get { return new List<string>(); } }

        public virtual List<string> HardcodedSubcategories { get { return new List<string>(); } }

        public virtual List<SchemaNameClassNamePair> SubcategoriesTarget { get { return new List<SchemaNameClassNamePair>(); } }

        public override string ToString()
        {
            return Description;
        }
    }
}
