// Stand-in for the host's IECProperty.IsReadOnly (216_Signals makes item type properties read-only): a property's
// read-only flag (a lightweight property's own; kept with any other property, false until set).
using System.Runtime.CompilerServices;

namespace Bentley.ECObjects.Schema
{
    public static class ECSchemaPropertyMembers
    {
        private sealed class Flag
        {
            public bool Value;
        }

        private static readonly ConditionalWeakTable<IECProperty, Flag> readOnly = new ConditionalWeakTable<IECProperty, Flag>();

        extension(IECProperty property)
        {
            public bool IsReadOnly
            {
                get
                {
                    Lightweight.LightweightProperty own = property as Lightweight.LightweightProperty;
                    return own != null ? own.IsReadOnly : readOnly.GetOrCreateValue(property).Value;
                }
                set
                {
                    Lightweight.LightweightProperty own = property as Lightweight.LightweightProperty;
                    if (own != null)
                        own.IsReadOnly = value;
                    else
                        readOnly.GetOrCreateValue(property).Value = value;
                }
            }
        }
    }
}
