// Stand-in for more of the host's property pane helpers (Bentley.ECObjects.UI.ECPropertyPane), for 019's published
// schemas and property symbols: a category without the expand flag, copying the hidden mark, a property's category
// (its own, else its class's), its extended type name and the value formatter registered for that type.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.UI
{
    public static class ECPropertyPaneMembers
    {
        extension(ECPropertyPane)
        {
            public static IECInstance CreateCategory(string name, string displayLabel, string description, int priority)
            {
                return ECPropertyPane.CreateCategory(name, displayLabel, description, priority, false);
            }

            public static void CopyHiddenAttribute(IECProperty to, IECProperty from)
            {
                IECInstance hidden = from.GetCustomAttributes("HideProperty");
                if (hidden != null)
                    to.SetCustomAttribute(hidden);
            }

            /// <summary>The category's name (null when neither the property nor ecClass has one), with its label, priority and expand flag.</summary>
            public static string GetCategoryInformation(out string category, out int priority, out bool expand, IECProperty property, IECClass ecClass)
            {
                IECInstance attribute = property.GetCustomAttributes("Category") ?? ecClass?.GetCustomAttributes("Category");
                category = null;
                priority = 0;
                expand = false;
                if (attribute == null)
                    return null;
                category = attribute["DisplayLabel"].StringValue;
                priority = attribute["Priority"].IntValue;
                expand = (bool)(attribute["Expand"].NativeValue ?? false);
                return attribute["Name"].StringValue;
            }

            /// <summary>The name of the property's extended type; null when it has none.</summary>
            public static string GetExtendedTypeName(IECProperty property)
            {
                IECInstance extendedType = property.GetCustomAttributes("ExtendedType");
                return extendedType?["Name"].StringValue;
            }

            public static IECPropertyValueFormatter GetPropertyValueFormatter(IECProperty property)
            {
                string extendedType = ECPropertyPane.GetExtendedTypeName(property);
                return extendedType == null ? null : Bentley.ECObjects.ECObjects.ExtendedTypeHelper.LocatePropertyValueFormatter(extendedType, property, false);
            }
        }
    }
}
