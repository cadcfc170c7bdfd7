using System.Collections.Generic;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// Provides a category of label definitions an application fixes (its name, display name, icon, order and subcategories,
    /// with the annotation targets of each). Registered with ContentManagementProviders under its Name.
    /// </summary>
    public abstract class ApplicationLabelDefinitionProvider
    {
        /// <summary>A fixed category of label definitions: its name, targets, subcategories (the first is the category itself), icon and order.</summary>
        public class HardcodedCategory
        {
            public HardcodedCategory(string name, List<SchemaNameClassNamePair> subcategoriesTarget, List<string> subcategories, string iconName, uint categoryOrder)
            {
                Name = name;
                SubcategoriesTarget = subcategoriesTarget ?? new List<SchemaNameClassNamePair>();
                Subcategories = subcategories ?? new List<string>();
                IconName = iconName;
                CategoryOrder = categoryOrder;
            }

            public string Name { get; private set; }
            public List<SchemaNameClassNamePair> SubcategoriesTarget { get; private set; }
            public List<string> Subcategories { get; private set; }
            public string IconName { get; private set; }
            public uint CategoryOrder { get; private set; }
        }

        public abstract string Name { get; }

        public abstract string DisplayName { get; }

        public abstract string Description { get; }

        public abstract string IconName { get; }

        public abstract uint CategoryOrder { get; }

        public virtual List<string> Subcategories { get { return new List<string>(); } }

        public virtual List<SchemaNameClassNamePair> SubcategoriesTarget { get { return new List<SchemaNameClassNamePair>(); } }

        public override string ToString()
        {
            return Description;
        }
    }
}
