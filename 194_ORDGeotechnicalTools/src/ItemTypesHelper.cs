using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Bentley.MstnPlatformNET;
using PELTELIN.CADD.Common.Xml;

namespace ORDGeotechnicalTools
{
    /// <summary>
    /// The item type libraries the borehole tools attach: found in the active file or its DgnLibs, else made in the
    /// active file.
    /// </summary>
    internal class ItemTypesHelper
    {
        /// <summary>
        /// The library of that name in the active file, else the first DgnLib selected for item types that holds it;
        /// null when none does.
        /// </summary>
        public static ItemTypeLibrary GetItemTypeLibarayByName(string name)
        {
            ItemTypeLibrary itemLib = ItemTypeLibrary.FindByName(name, Session.Instance.GetActiveDgnFile());
            if (itemLib != null)
            {
                return itemLib;
            }
            foreach (DgnFile dgnFile in new DgnLibIterator(DgnLibSelector.ItemType))
            {
                itemLib = ItemTypeLibrary.FindByName(name, dgnFile);
                if (itemLib != null)
                {
                    return itemLib;
                }
            }
            return null;
        }

        /// <summary>
        /// The borehole item type of the library; a library or item type missing is made in the active file with the
        /// borehole's properties (all text) and the library written.
        /// </summary>
        public static ItemType GetOrCreateBoreHoleItemType(string libraryName, string itemTypeName)
        {
            return GetOrCreateItemType(libraryName, itemTypeName, BoreHoleItemTypeParams(new BoreHole()));
        }

        /// <summary>
        /// The item type of the library; a library or item type missing is made in the active file with the given
        /// properties and the library written.
        /// </summary>
        internal static ItemType GetOrCreateItemType(string libraryName, string itemTypeName, List<ItemTypeParams> properties)
        {
            ItemTypeLibrary itemLib = GetItemTypeLibarayByName(libraryName);
            if (itemLib == null)
            {
                itemLib = ItemTypeLibrary.Create(libraryName, Session.Instance.GetActiveDgnFile());
            }
            ItemType itemType = itemLib.GetItemTypeByName(itemTypeName);
            if (itemType == null)
            {
                itemType = itemLib.AddItemType(itemTypeName);
                foreach (ItemTypeParams param in properties)
                {
                    CustomProperty property = itemType.AddProperty(param.propertyName);
                    property.Type = param.typeKind;
                }
                itemLib.Write();
            }
            return itemType;
        }

        /// <summary>
        /// Attaches the item type to the element (or reuses the one it has) and writes the borehole's values into it.
        /// </summary>
        public static void PopulateBoreHoleItemType(ItemType itemType, Bentley.DgnPlatformNET.Elements.Element element, BoreHole boreHole)
        {
            PopulateItemType(itemType, element, BoreHoleItemTypeParams(boreHole));
        }

        /// <summary>
        /// Attaches the item type to the element (or reuses the one it has) and writes the values (as text) into it.
        /// </summary>
        internal static void PopulateItemType(ItemType itemType, Bentley.DgnPlatformNET.Elements.Element element, List<ItemTypeParams> values)
        {
            if (itemType == null || element == null)
            {
                return;
            }
            CustomItemHost customItemHost = new CustomItemHost(element, false);
            IDgnECInstance item = customItemHost.GetCustomItem(itemType.Library.Name, itemType.Name) ?? customItemHost.ApplyCustomItem(itemType);
            if (item == null)
            {
                return;
            }
            foreach (ItemTypeParams param in values)
            {
                IECPropertyValue value = item.GetPropertyValue(param.propertyName);
                if (value != null)
                {
                    value.StringValue = param.value == null ? string.Empty : param.value.ToString();
                }
            }
            item.WriteChanges();
        }

        /// <summary>The borehole's values under the item type's property names.</summary>
        private static List<ItemTypeParams> BoreHoleItemTypeParams(BoreHole boreHole)
        {
            List<ItemTypeParams> result = new List<ItemTypeParams>();
            string[,] values =
            {
                { "BoreholeID", boreHole.BoreholeId }, { "Type", boreHole.Type }, { "BoringDate", boreHole.BoringDate },
                { "Alignment", boreHole.Alignment }, { "Station", boreHole.Station }, { "Offset", boreHole.Offset },
                { "Northing", boreHole.Location.Northing }, { "Easting", boreHole.Location.Easting },
                { "Latitude", boreHole.Location.Latitude }, { "Longitude", boreHole.Location.Longitude },
                { "Elevation", boreHole.Location.Elevation },
            };
            for (int i = 0; i < values.GetLength(0); i++)
            {
                result.Add(new ItemTypeParams { propertyName = values[i, 0], typeKind = CustomProperty.TypeKind.String, value = values[i, 1] });
            }
            return result;
        }
    }
}
