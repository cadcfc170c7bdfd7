/*
 * Static helpers for reading, finding and renaming custom item type properties in the active
 * design file. Lookups go from library to item type to property. The Try variants log exceptions
 * and return false instead of throwing, and the name-based variants find the library themselves
 * and dispose it afterwards. Renaming saves every element's current value as a string, replaces
 * the property definition, writes the library, then writes the saved values back under the new
 * name.
 */
using System;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.ECObjects.Instance;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;

namespace BraviLia
{
    public class ItemTypeUtility
    {
        static void ThrowIfNull(object o, string method, string msg)
        {
            if (o == null)
            {
                throw new Exception(method + ": " + msg);
            }
        }

        public static IDgnECInstance GetCustomItemFromElement(Element element, string libraryName, string itemTypeName)
        {
            // Callers such as GetPropertyFromElement treat a null result as the element not
            // carrying the item type.
            var customItemHost = new CustomItemHost(element, false);
            return customItemHost.GetCustomItem(libraryName, itemTypeName);
        }

        public static IECPropertyValue GetPropertyFromElement(Element element, string libraryName, string itemTypeName, string propertyName)
        {
            IDgnECInstance item = GetCustomItemFromElement(element, libraryName, itemTypeName);

            if (item == null)
            {
                return null;
            }

            return item.GetPropertyValue(propertyName);
        }

        public static List<Tuple<Element, IECPropertyValue>> GetElementsWithProperty(string libraryName, string itemTypeName, string propertyName)
        {
            List<Tuple<Element, IECPropertyValue>> tuples = new List<Tuple<Element, IECPropertyValue>>();
            // Scans every graphic element in the active model and pairs it with its property
            // value; elements with a null value are skipped.
            foreach (Element element in Session.Instance.GetActiveDgnModel().GetGraphicElements())
            {
                IECPropertyValue property = GetPropertyFromElement(element, libraryName, itemTypeName, propertyName);
                if (property != null)
                {
                    tuples.Add(Tuple.Create(element, property));
                }
            }

            return tuples;
        }

        public static List<Tuple<Element, IECPropertyValue>> GetElementsWithProperty(ItemTypeLibrary library, ItemType itemType, string propertyName)
        {
            return GetElementsWithProperty(library.Name, itemType.Name, propertyName);
        }

        /// <summary>
        /// Order matters: values are captured as strings before the property is removed, and the
        /// library is written before they are restored under the new name. The new property is
        /// always typed String, so values from other property types come back in string form; for
        /// example, panels holding "A" and "B" keep "A" and "B".
        /// </summary>
        public static void ChangePropertyName(ItemTypeLibrary library, ItemType itemType, CustomProperty property, string newPropertyName)
        {
            var elementsAndValues = GetElementsWithProperty(library, itemType, property.Name).ConvertAll(elemWithProperty => Tuple.Create(elemWithProperty.Item1, elemWithProperty.Item2.StringValue));
            
            itemType.RemoveProperty(property);
            itemType.AddProperty(newPropertyName).Type = CustomProperty.TypeKind.String;

            library.Write();

            foreach (var elementWithPanelName in elementsAndValues)
            {
                // Each element's item is fetched again after the library write, and the saved
                // string is set under the new name and written.
                var customItem = GetCustomItemFromElement(elementWithPanelName.Item1, library.Name, itemType.Name);
                customItem.SetAsString(newPropertyName, elementWithPanelName.Item2);
                customItem.WriteChanges();
            }
        }

        /// <summary>
        /// Looks up library, item type and property by name, throwing with a descriptive message at
        /// the first one missing, then renames and disposes the library.
        /// </summary>
        public static void ChangePropertyName(string itemTypeLibraryName, string itemTypeName, string currentPropertyName, string newPropertyName)
        {
            ItemTypeLibrary theLibrary = ItemTypeLibrary.FindByName(itemTypeLibraryName, Session.Instance.GetActiveDgnFile());
            ThrowIfNull(theLibrary, "SetPropertyName", "Unable to find item type library \"" + itemTypeLibraryName + "\" in the provided design file.");

            ItemType itemType = theLibrary.GetItemTypeByName(itemTypeName);
            ThrowIfNull(itemType, "SetPropertyName", "Unable to find item type \"" + itemTypeName + "\" in library \"" + itemTypeLibraryName + "\"");

            CustomProperty itemProperty = itemType.GetPropertyByName(currentPropertyName);
            ThrowIfNull(itemProperty, "SetPropertyName", "Unable to find property \"" + currentPropertyName + "\" of item type \"" + itemTypeName + "\" in library \"" + itemTypeLibraryName + "\"");

            ChangePropertyName(theLibrary, itemType, itemProperty, newPropertyName);

            ObjectUtility.DisposeIfValid(theLibrary);
        }

        /// <summary>
        /// Wraps the rename, logging any exception and returning false; steps completed before the
        /// exception are not undone.
        /// </summary>
        public static bool TryChangePropertyName(ItemTypeLibrary library, ItemType itemType, CustomProperty property, string newPropertyName)
        {
            try
            {
                ChangePropertyName(library, itemType, property, newPropertyName);
            }
            catch(Exception ex)
            {
                Common.LogUtility.LogEx(ex);
                return false;
            }

            return true;
        }

        public static bool TryChangePropertyName(string itemTypeLibraryName, string itemTypeName, string currentPropertyName, string newPropertyName)
        {
            try
            {
                ChangePropertyName(itemTypeLibraryName, itemTypeName, currentPropertyName, newPropertyName);
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Exceptions are logged and treated as not found, so callers only see a null library and
        /// false.
        /// </summary>
        public static bool TryGetItemTypeLibrary(string libraryName, out ItemTypeLibrary libraryOut)
        {
            try
            {
                libraryOut = ItemTypeLibrary.FindByName(libraryName, Session.Instance.GetActiveDgnFile());
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
                libraryOut = null;
            }

            return libraryOut != null;
        }

        public static bool TryGetItemType(ItemTypeLibrary library, string itemTypeName, out ItemType itemTypeOut)
        {
            try
            {
                itemTypeOut = library.GetItemTypeByName(itemTypeName);
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
                itemTypeOut = null;
            }

            return itemTypeOut != null;
        }

        /// <summary>
        /// The library is disposed once the item type lookup is done, whether or not the item type
        /// was found.
        /// </summary>
        public static bool TryGetItemType(string libraryName, string itemTypeName, out ItemType itemTypeOut)
        {
            ItemTypeLibrary library;
            if (TryGetItemTypeLibrary(libraryName, out library))
            {
                TryGetItemType(library, itemTypeName, out itemTypeOut);
            }
            else
            {
                itemTypeOut = null;
            }

            ObjectUtility.DisposeIfValid(library);

            return itemTypeOut != null;
        }

        /// <summary>
        /// True when the item type has a property with this name; the lookup uses the item type
        /// alone.
        /// </summary>
        public static bool TryGetItemTypeProperty(ItemTypeLibrary library, ItemType itemType, string propertyName, out CustomProperty propertyOut)
        {
            propertyOut = itemType.GetPropertyByName(propertyName);
            return propertyOut != null;
        }

        public static bool TryGetItemTypeProperty(string libraryName, string itemTypeName, string propertyName, out CustomProperty propertyOut)
        {
            ItemTypeLibrary lib;
            ItemType itemType;
            // The && short-circuits, so the item type is looked up only when the library was
            // found; the library is disposed on both branches.
            if(TryGetItemTypeLibrary(libraryName, out lib) && TryGetItemType(lib, itemTypeName, out itemType))
            {
                propertyOut = itemType.GetPropertyByName(propertyName);
            }
            else
            {
                propertyOut = null;
            }

            ObjectUtility.DisposeIfValid(lib);
            return propertyOut != null;
        }

        /// <summary>
        /// Also false when the lookup threw, because TryGetItemType logs the exception and yields
        /// null.
        /// </summary>
        public static bool ItemTypeExists(ItemTypeLibrary library, string itemTypeName)
        {
            ItemType itemType;
            if(!TryGetItemType(library, itemTypeName, out itemType) || itemType == null)
            {
                return false;
            }

            return true;
        }

        public static bool ItemTypeExists(string itemTypeLibraryName, string itemTypeName)
        {
            ItemType itemType;
            if (!TryGetItemType(itemTypeLibraryName, itemTypeName, out itemType) || itemType == null)
            {
                return false;
            }

            return true;
        }
    }
}
