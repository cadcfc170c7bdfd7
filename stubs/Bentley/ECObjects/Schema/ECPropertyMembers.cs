// Stand-in for more of the host's EC property (Bentley.ECObjects.Schema.IECProperty/ECProperty), for 019's published
// schemas: the class holding a property, its description, read-only flag, local custom attributes, pane priority and
// hidden mark (the last two kept on the property pane's attributes).
using System.Runtime.CompilerServices;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Schema
{
    public static class ECPropertyMembers
    {
        private sealed class Data
        {
            public IECClass Owner;
            public string Description;
            public bool IsReadOnly;
        }

        private static readonly ConditionalWeakTable<IECProperty, Data> data = new ConditionalWeakTable<IECProperty, Data>();

        internal static void SetOwner(IECProperty property, IECClass owner)
        {
            data.GetOrCreateValue(property).Owner = owner;
        }

        extension(IECProperty property)
        {
            /// <summary>The class the property was added to; null when none.</summary>
            public IECClass ClassDefinition => data.GetOrCreateValue(property).Owner;

            public string Description
            {
                get => data.GetOrCreateValue(property).Description;
                set => data.GetOrCreateValue(property).Description = value;
            }

            /// <summary>The property's own custom attribute of that class (attributes of base classes are not looked at).</summary>
            public IECInstance GetLocalCustomAttributes(IECClass attributeClass) => property.GetCustomAttributes(attributeClass);

            public int GetPropertyPriority()
            {
                IECInstance attribute = property.GetCustomAttributes("PropertyPriority");
                return attribute == null ? 0 : attribute["Priority"].IntValue;
            }

            public bool IsHidden() => UI.ECPropertyPane.IsHidden(property);
        }

        extension(ECProperty property)
        {
            public bool IsReadOnly
            {
                get => data.GetOrCreateValue(property).IsReadOnly;
                set => data.GetOrCreateValue(property).IsReadOnly = value;
            }
        }
    }
}
