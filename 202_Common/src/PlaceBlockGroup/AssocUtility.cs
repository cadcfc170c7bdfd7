using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Schema;

namespace PlaceBlockGroup
{
    /// <summary>
    /// The alignment association of placed elements: the alignment name an element's item type records, and the
    /// "Alignment" property added to item types made before it existed (with the elements that carry them).
    /// </summary>
    internal static class AssocUtility
    {
        /// <summary>The alignment placed elements are associated with: the selected alignment while association is on,
        /// else none.</summary>
        public static string AssocAlignmentName
        {
            get { return Properties.Settings.Default.userAssocAlignment ? Properties.Settings.Default.userSelectedAlignment ?? string.Empty : string.Empty; }
        }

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
