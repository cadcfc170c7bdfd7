// Stand-in for the host's standard custom attribute that marks an items schema (Bentley.ECObjects.Standards.ItemsSchemaIdentifier):
// applied to a schema, it tells whether the schema's classes are item types a user may attach.
using System.Runtime.CompilerServices;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Standards
{
    public class ItemsSchemaIdentifier
    {
        private static readonly ConditionalWeakTable<IECSchema, ItemsSchemaIdentifier> applied = new ConditionalWeakTable<IECSchema, ItemsSchemaIdentifier>();

        public ItemsSchemaIdentifier(bool userAttachable)
        {
            UserAttachable = userAttachable;
        }

        public bool UserAttachable { get; }

        public void ApplyTo(IECSchema schema)
        {
            applied.Remove(schema);
            applied.Add(schema, this);
        }

        /// <summary>The identifier applied to the schema; null when none is.</summary>
        public static ItemsSchemaIdentifier GetFrom(IECSchema schema)
        {
            ItemsSchemaIdentifier identifier;
            return applied.TryGetValue(schema, out identifier) ? identifier : null;
        }
    }
}
