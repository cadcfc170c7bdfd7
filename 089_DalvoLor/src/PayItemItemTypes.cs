/*
 * Maintains a Conduits item type library holding a ConduitIT item type with three string
 * properties, and applies that item type to drawn elements. Create must succeed first. It finds
 * the library in the active file or creates one, then adds the item type and properties only if
 * the item type is missing. Attach finds the item type again, applies it to an element and fills
 * the pay item number, description and unit from Program.conduit. Both methods log exceptions
 * through Program.LogEx instead of throwing.
 */
using System;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;

namespace DalvoLor
{
    public class PayItemItemTypes
    {
        private string PayItemName
        {
            get
            {
                return "ConduitIT";
            }
        }
        private string Side { get; set; }
        string LibraryName
        {
            get
            {
                return "Conduits";
            }
        }
        /// <summary>
        /// Reads the shared Program.conduit on every access, so each use sees the latest selection
        /// made in the main user form.
        /// </summary>
        private Conduits conduit
        {
            get
            {
                return Program.conduit;
            }
        }
        public void Attach(Element elt)
        {
            try
            {
                // Spaces are removed from the Id, so 630 01 is stored as 63001. If Program.conduit
                // is null this line throws, the catch only logs, and the element is left
                // untouched.
                string payItemNumber = conduit.ConduitPayItem.attributes.Id.Replace(" ", "");
                
                using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                {

                    var itemType = library?.GetItemTypeByName(PayItemName);
                    // A missing library or item type ends the method without writing anything, as
                    // when Create has not run for this file.
                    if (itemType == null) return;
                    var cih = new CustomItemHost(elt, false);
                    var instance = cih.ApplyCustomItem(itemType);
                    if (instance == null) return;
                    var propName = "PayItemNumber";
                    // Converts the name to its valid EC form before the lookup.
                    ECNameValidation.EncodeToValidName(ref propName);
                    IECPropertyValue pv = instance.GetPropertyValue(propName);
                    if (pv != null)
                    {
                        pv.StringValue = payItemNumber;
                        // Each property is written as soon as it is set, so a later failure does
                        // not undo values already written.
                        instance.WriteChanges();
                    }

                    //PayItemDescription
                    propName = "PayItemDescription";
                    ECNameValidation.EncodeToValidName(ref propName);
                    pv = instance.GetPropertyValue(propName);
                    if (pv != null)
                    {
                        if (conduit != null)
                        {
                            pv.StringValue = conduit.ConduitPayItem.attributes.Description;
                            instance.WriteChanges();
                        }
                    }

                    //UnitOfMeasure
                    propName = "UnitOfMeasure";
                    ECNameValidation.EncodeToValidName(ref propName);
                    pv = instance.GetPropertyValue(propName);
                    if (pv != null)
                    {
                        // The unit is always LF, whatever the pay item holds.
                        pv.StringValue = "LF";
                        instance.WriteChanges();
                    }

                }
                
            }
            catch (Exception ex)
            {
                Program.LogEx( ex);
            }
        }

        /// <summary>
        /// Adds the ConduitIT item type with its three string properties to library and saves it.
        /// An existing item type is left exactly as it is, even if its properties differ.
        /// </summary>
        void CreatePayItemProperties(ItemTypeLibrary library)
        {
            try
            {
                if (library == null) return; //something terrible has happened.
                var itemType = library?.GetItemTypeByName(PayItemName); //if found, exit
                if (itemType != null) return; //found, do not do any writes or updates.

                //create item type
                itemType = library?.AddItemType(PayItemName); //if null, library not found.
                if (itemType == null)
                {
                    Program.Log("ERROR CREATING ITEM TYPE AND PROPERTIES: " + PayItemName);
                    return;
                }

                //add property
                //The name of the property.

                CustomProperty prop = itemType.AddProperty("PayItemNumber");
                //The type of the property.
                prop.Type = CustomProperty.TypeKind.String;
                //The default value to assign to the custom property.
                prop.DefaultValue = "";

                prop = itemType.AddProperty("PayItemDescription");
                prop.Type = CustomProperty.TypeKind.String;
                prop.DefaultValue = "";

                prop = itemType.AddProperty("UnitOfMeasure");
                prop.Type = CustomProperty.TypeKind.String;
                prop.DefaultValue = "LF";
                // Saves the additions; none of the early returns above reach this write.
                library.Write();
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        /// <summary>
        /// creates Item types in user preferences, not dgn preferences.
        /// </summary>
        /// <returns></returns>
        public bool Create()
        {
            // Returns false when no conduit is selected or an exception is caught. Otherwise it
            // returns true, even when a new library could not be created.
            if (conduit == null) return false;
            try
            {
                string log = string.Empty;
                using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                {
                    if (library != null) //this is already done
                    {
                        CreatePayItemProperties(library); //add attributes to library.
                        return true;
                    }
                    else if (ItemTypeHelpers.CreateNewLibrary(LibraryName, out log))
                    {
                        Program.Log( log);
                        using (ItemTypeLibrary newLibrary = ItemTypeHelpers.GetItemTypeLibarayByName(LibraryName))
                        {
                            if (newLibrary != null)  CreatePayItemProperties(newLibrary);
                        }
                    }
                   
                } //end of using.
                return true;
               
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }

            return false;
        }

       
    }


}
