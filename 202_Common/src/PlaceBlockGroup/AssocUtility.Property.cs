using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Schema;

namespace PlaceBlockGroup
{
    /// <summary>
    /// The "Alignment" property added to item types made before it existed, and to the elements that carry them.
    /// </summary>
    internal static partial class AssocUtility
    {
        /// <summary>Adds the text property to the item type when it lacks it and writes the library; true only when it
        /// was added.</summary>
        public static bool CreateNewProperty(ItemType itemType, string propertyName)
        {
            if (itemType.GetPropertyByName(propertyName) != null)
                return false;
            CustomProperty property = itemType.AddProperty(propertyName);
            property.Type = CustomProperty.TypeKind.String;
            itemType.Library.Write();
            return true;
        }

        /// <summary>Gives every element carrying the item type the new property (empty), so the elements show it.</summary>
        public static void UpdateElementsWithNewProperty(ItemType itemType, string libraryName, string itemTypeName, string propertyName, ModelElementsCollection elements)
        {
            string name = propertyName;
            ECNameValidation.EncodeToValidName(ref name, true);
            foreach (Element element in elements)
            {
                var item = new CustomItemHost(element, false).GetCustomItem(libraryName, itemTypeName);
                if (item == null)
                    continue;
                var value = item.GetPropertyValue(name);
                if (value != null)
                {
                    value.StringValue = string.Empty;
                    item.WriteChanges();
                }
            }
        }
    }
}
