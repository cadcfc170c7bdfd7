// Stand-in for more of the host's EC instance (Bentley.ECObjects.Instance.IECInstance), for 019: the enabler an
// instance is presented under (kept beside the instance) and a dump of its class and values as text.
using System.IO;
using System.Runtime.CompilerServices;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public static class ECInstanceMembers
    {
        private sealed class EnablerHolder
        {
            public IECNamed Enabler;
        }

        private static readonly ConditionalWeakTable<IECInstance, EnablerHolder> enablers = new ConditionalWeakTable<IECInstance, EnablerHolder>();

        extension(IECInstance instance)
        {
            public IECNamed Enabler
            {
                get => enablers.GetOrCreateValue(instance).Enabler;
                set => enablers.GetOrCreateValue(instance).Enabler = value;
            }

            /// <summary>Writes the class name and then one "name = value" line per property, each line after indent.</summary>
            public void Dump(TextWriter writer, string indent)
            {
                writer.WriteLine(indent + instance.ClassDefinition.Name);
                foreach (IECProperty property in instance.ClassDefinition.Properties(true))
                {
                    IECPropertyValue value = instance.GetPropertyValue(property.Name);
                    writer.WriteLine(indent + "  " + property.Name + " = " + (value == null || value.IsNull ? "(null)" : value.StringValue));
                }
            }
        }
    }
}
