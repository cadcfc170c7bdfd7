/*
 * Wraps the named entity set for label definitions. Add creates entries through
 * LabelDefinition.Create, and Get casts what the base set finds.
 */
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>The label definitions of the content-management model, by name.</summary>
    public class LabelDefinitionNameSet : NamedEntitySetEmbedding
    {
        protected LabelDefinitionNameSet()
        {
        }

        internal static LabelDefinitionNameSet Create()
        {
            return new LabelDefinitionNameSet();
        }

        public LabelDefinition Add(string name)
        {
            return Add(name, LabelDefinition.Create()) as LabelDefinition;
        }

        public new LabelDefinition Get(string name)
        {
            // The as cast yields null when nothing has the name or the entry is not a
            // LabelDefinition.
            return base.Get(name) as LabelDefinition;
        }
    }
}
