/*
 * Upgrades an existing sign item-type library and the sign elements already placed in the active
 * model to a newer property layout. UpdatePanelAndPostAttributes is the only public entry point.
 * It returns early unless the library and SignPostIT exist. It then edits the schema in a fixed
 * order: rename the old post properties, add or re-prioritise properties on the panel, post and
 * connector item types, and remove leftover old post properties. Each of these steps opens, writes
 * and disposes its own library handle. Finally it walks every graphic element in the active model
 * and fills the new values on applied post and panel items.
 */
using System;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Common;

namespace BraviLia
{
    public class ItemTypeUpdater
    {
        public ItemTypeUpdater()
        {
        
        }

        /// <summary>
        /// Used only to read applied items from elements; the schema edits look the library up
        /// through SignsItemTypeLibrary.LibraryName instead.
        /// </summary>
        private string LibraryName
        {
            get
            {
                return "SignITL";
            }
        }

        /// <summary>
        /// Runs the action only when the item type has a property with that name, so
        /// re-prioritising a property an older library lacks is silently skipped.
        /// </summary>
        private void OnProperty(ItemType itemType, string propertyName, System.Action<CustomProperty> action)
        {
            CustomProperty property = itemType.GetPropertyByName(propertyName);

            ObjectUtility.OnValidObject(property,()=> { action.Invoke(property);});
        }

        /// <summary>
        /// Scans the item types of the library for an exact, case-sensitive name match; returns
        /// false when the library itself cannot be found.
        /// </summary>
        private bool IsItemTypeCreated(string name)
        {
            bool retval = false;

            ItemTypeLibrary library;
            if (ItemTypeUtility.TryGetItemTypeLibrary(SignsItemTypeLibrary.LibraryName, out library))
            {
                // Get the IT 
                foreach (var itemType in library.ItemTypes)
                {
                   // The loop keeps going after a match; the result only changes from false to
                   // true.
                   if (itemType.Name.Equals(name))
                   {
                        retval = true;
                   }
                }
            }
            
            // DisposeIfValid tolerates a null library, so this runs whether or not the lookup
            // succeeded.
            ObjectUtility.DisposeIfValid(library);

            return retval;
        }

        /// <summary>
        /// Display order for panel properties: the first of these 18 names gets priority 17 and the
        /// last gets 0 when applied items are updated.
        /// </summary>
        private static readonly string[] OrderedPanelAttributeNames = new string[] {"PayItemNumber","PayItemDescription",
            "UnitOfMeasure","DesignNotes", "ConstructionRemarks",
              "AssemblyName", "panelApplication",
            "PanelClass",	"PanelName", "PanelDescription", "PanelSize",
            "State", "Front", "Row",
            "Column", "PanelArea", "Location", "PanelRotation"	};
        /// <summary>
        /// Display order for post properties: the first of these 15 names gets priority 14 and the
        /// last gets 0.
        /// </summary>
        private static readonly string[] OrderedPostAttributeNames = new string[] {
"ConstructionRemarks","DesignNotes","PayItemNumber","PayItemDescription","PayItems",
"UnitOfMeasure", "AssemblyName", "Installation", "Mounting",
"State", "SignType", "Option",
"BlockName", "Station", "Alignment"};


        /// <summary>
        /// Adds an array property "PayItems" whose elements are a custom struct with string
        /// PayItemNumber and PayItemDescription members. The struct type is created only together
        /// with the property, so a second run finds PayItems and only resets its priority.
        /// </summary>
        private void AddPayItemsAttributeToItemType(ItemTypeLibrary library, ItemType itemType, int priority)
        {
            CustomProperty prop = itemType.GetPropertyByName("PayItems");
            if (prop == null)
            {
                CustomPropertyType newcustomtype = library.AddCustomType("PayItemStruct");
                CustomProperty payItemNumber = newcustomtype.AddProperty("PayItemNumber");
                payItemNumber.Type = CustomProperty.TypeKind.String;
                CustomProperty payItemDescription = newcustomtype.AddProperty("PayItemDescription");
                payItemDescription.Type = CustomProperty.TypeKind.String;
                prop = itemType.AddProperty("PayItems");
                prop.Type = CustomProperty.TypeKind.Custom;
                prop.CustomType = newcustomtype;
                prop.IsArray = true;
            }
            prop.Priority = priority;
        }


        /// <summary>
        /// Idempotent add: an existing property keeps its type, but its priority and default value
        /// are overwritten on every call.
        /// </summary>
        private void AddStringAttributeToItemType(ItemType itemtype, string name, int priority, string defaultValue = "")
        {
            CustomProperty panelProp = null;
            panelProp = itemtype.GetPropertyByName(name);
            if (panelProp == null)
            {
                panelProp = itemtype.AddProperty(name);
                panelProp.Type = CustomProperty.TypeKind.String;
            }
            panelProp.Priority = priority;
            panelProp.DefaultValue = defaultValue;
        }

        /// <summary>
        /// Same pattern as the string variant, creating a Double property when absent.
        /// </summary>
        private void AddDoubleAttributeToItemType(ItemType itemtype, string name, int priority, double defaultValue = 0.0)
        {
            CustomProperty panelProp = null;
            panelProp = itemtype.GetPropertyByName(name);
            if (panelProp == null)
            {
                panelProp = itemtype.AddProperty(name);
                panelProp.Type = CustomProperty.TypeKind.Double;
            }
            panelProp.Priority = priority;
            panelProp.DefaultValue = defaultValue;
        }

        /// <summary>
        /// Adds the pay-item and notes properties to SignPanelIT and re-prioritises the existing
        /// panel properties. Nothing is written unless both the library and the item type are
        /// found.
        /// </summary>
        private void AppendNewAttributesToPanelItemType()
        {
            ItemTypeLibrary lib;

            if (ItemTypeUtility.TryGetItemTypeLibrary(SignsItemTypeLibrary.LibraryName, out lib))
            {
                ItemType itemType;
                if (ItemTypeUtility.TryGetItemType(lib, "SignPanelIT", out itemType))
                {
                    AddStringAttributeToItemType(itemType, "PayItemNumber", 15,"");
                    AddStringAttributeToItemType(itemType, "PayItemDescription", 14,"");
                    AddStringAttributeToItemType(itemType, "UnitOfMeasure", 13, "EA");
                    AddStringAttributeToItemType(itemType, "DesignNotes", 12,"");
                    AddStringAttributeToItemType(itemType, "ConstructionRemarks", 11,"");
                    AddDoubleAttributeToItemType(itemType, "PanelRotation", 0, 0.0);
                    OnProperty(itemType, "AssemblyName", (CustomProperty prop) => { prop.Priority = 12; });
                    OnProperty(itemType, "panelApplication", (CustomProperty prop) => { prop.Priority = 11; });
                    OnProperty(itemType, "PanelClass", (CustomProperty prop) => { prop.Priority = 10; });
                    OnProperty(itemType, "PanelName", (CustomProperty prop) => { prop.Priority = 9; });
                    OnProperty(itemType, "PanelDescription", (CustomProperty prop) => { prop.Priority = 8; });
                    OnProperty(itemType, "PanelSize", (CustomProperty prop) => { prop.Priority = 7; });
                    OnProperty(itemType, "State", (CustomProperty prop) => { prop.Priority = 6; });
                    OnProperty(itemType, "Front", (CustomProperty prop) => { prop.Priority = 5; });
                    OnProperty(itemType, "Row", (CustomProperty prop) => { prop.Priority = 4; });
                    OnProperty(itemType, "Column", (CustomProperty prop) => { prop.Priority = 3; });
                    OnProperty(itemType, "PanelArea", (CustomProperty prop) => { prop.Priority = 2; });
                    OnProperty(itemType, "Location", (CustomProperty prop) => { prop.Priority = 1; });
                    // Persists the schema edits; without this call the property changes would be
                    // discarded when the handle is disposed.
                    lib.Write();
                }
            }
            ObjectUtility.DisposeIfValid(lib);
        }

        /// <summary>
        /// Post counterpart. If the earlier rename succeeded, PayItemNumber and PayItemDescription
        /// already exist here, so only their priority and default are set instead of new properties
        /// being added.
        /// </summary>
        private void AppendNewAttributesToPostItemType()
        {
            ItemTypeLibrary lib;

            if (ItemTypeUtility.TryGetItemTypeLibrary(SignsItemTypeLibrary.LibraryName, out lib))
            {
                ItemType itemType;
                if (ItemTypeUtility.TryGetItemType(lib, "SignPostIT", out itemType))
                {
                    AddStringAttributeToItemType(itemType, "PayItemNumber", 14,"");
                    AddStringAttributeToItemType(itemType, "PayItemDescription", 13,"");
                    // Slots the PayItems array between the pay-item strings and UnitOfMeasure in
                    // priority.
                    AddPayItemsAttributeToItemType(lib, itemType, 12);
                    AddStringAttributeToItemType(itemType, "UnitOfMeasure", 11, "EA");
                    AddStringAttributeToItemType(itemType, "DesignNotes", 10,"");
                    AddStringAttributeToItemType(itemType, "ConstructionRemarks", 9,"");
                    OnProperty(itemType, "AssemblyName", (CustomProperty prop) => { prop.Priority = 8; });
                    OnProperty(itemType, "Installation", (CustomProperty prop) => { prop.Priority = 7; });
                    OnProperty(itemType, "Mounting", (CustomProperty prop) => { prop.Priority = 6; });
                    OnProperty(itemType, "State", (CustomProperty prop) => { prop.Priority = 5; });
                    OnProperty(itemType, "SignType", (CustomProperty prop) => { prop.Priority = 4; });
                    OnProperty(itemType, "Option", (CustomProperty prop) => { prop.Priority = 3; });
                    OnProperty(itemType, "BlockName", (CustomProperty prop) => { prop.Priority = 2; });
                    OnProperty(itemType, "Station", (CustomProperty prop) => { prop.Priority = 1; });
                    OnProperty(itemType, "Alignment", (CustomProperty prop) => { prop.Priority = 0; });
                    lib.Write();
                }
            }
            ObjectUtility.DisposeIfValid(lib);
        }

        /// <summary>
        /// Adds source and target id strings to SignConnectorIT and places AssemblyName above them
        /// with priority 2.
        /// </summary>
        private void AppendNewAttributesToConnectorItemType()
        {
            ItemTypeLibrary lib;

            if (ItemTypeUtility.TryGetItemTypeLibrary(SignsItemTypeLibrary.LibraryName, out lib))
            {
                ItemType itemType;
                if (ItemTypeUtility.TryGetItemType(lib, "SignConnectorIT", out itemType))
                {
                    AddStringAttributeToItemType(itemType, "SourceItemId", 1, "");
                    AddStringAttributeToItemType(itemType, "TargetItemId", 0, "");
                    OnProperty(itemType, "AssemblyName", (CustomProperty prop) => { prop.Priority = 2; });
                    lib.Write();
                }
            }
            ObjectUtility.DisposeIfValid(lib);
        }

        /// <summary>
        /// No-op when the property is absent, so repeated runs do not fail.
        /// </summary>
        private void RemoveProperty(ItemType itemType, string name)
        {
            CustomProperty property = itemType.GetPropertyByName(name);
            ObjectUtility.OnValidObject(property, () => { itemType.RemoveProperty(property); });
        }
        /// <summary>
        /// Runs after the rename, so PayName and PayItem only remain here if they could not be
        /// renamed. Removing them then drops them from SignPostIT.
        /// </summary>
        private void RemoveOldAttributesFromPostItemType()
        {
            ItemTypeLibrary lib;
            if (ItemTypeUtility.TryGetItemTypeLibrary(SignsItemTypeLibrary.LibraryName, out lib))
            {
                ItemType itemType;
                if (ItemTypeUtility.TryGetItemType(lib, "SignPostIT", out itemType))
                {
                    RemoveProperty(itemType, "PayName");
                    RemoveProperty(itemType, "PayItem");
                    lib.Write();
                }
            }
            ObjectUtility.DisposeIfValid(lib);
        }


        /// <summary>
        /// Passes the priority to SetArrayIndex on the instance's property value and writes
        /// immediately. Each call commits separately.
        /// </summary>
        private void SetAttributePriority(IDgnECInstance appliedItem, string name, int priority)
        {
            var property = appliedItem.GetPropertyValue(name);
            ObjectUtility.OnValidObject(property, () => {property.SetArrayIndex(priority); appliedItem.WriteChanges(); });
        }

        /// <summary>
        /// Sets a string value and writes at once; properties missing from the instance are
        /// skipped.
        /// </summary>
        private void SetAttributeValue(IDgnECInstance appliedItem, string name, string value="")
        {
            var property = appliedItem.GetPropertyValue(name);
            ObjectUtility.OnValidObject(property, () =>
            {
                property.StringValue = value;
                appliedItem.WriteChanges();
            });
        }

        private void RemoveAttribute(IDgnECInstance appliedItem, string name)
        {
            var property = appliedItem.GetPropertyValue(name);
            ObjectUtility.OnValidObject(property, () => { appliedItem.RemoveValue(property); appliedItem.WriteChanges(); });
        }

        /// <summary>
        /// Copies the old PayItem value into both PayItemNumber and PayItemDescription. If PayItem
        /// is absent, both get empty strings. It then applies the ordered panel priorities.
        /// </summary>
        private void AttachNewAttributesToPanelElement(Element element)
        {
            try
            {
                var customItemHost = new CustomItemHost(element, false);

                //Get the appliedItem for the ID.
                var appliedItem = customItemHost.GetCustomItem(LibraryName, "SignPanelIT");
                if (appliedItem != null)
                {
                    var PayItem = appliedItem.GetPropertyValue("PayItem");
                    string payitemname = string.Empty;
                    if (PayItem != null)
                    {
                        payitemname = PayItem.StringValue;
                    }

                    SetAttributeValue(appliedItem, "PayItemNumber", payitemname);
                    SetAttributeValue(appliedItem, "PayItemDescription", payitemname);
                    SetAttributeValue(appliedItem, "UnitOfMeasure", "EA");
                    SetAttributeValue(appliedItem, "DesignNotes", "");
                    SetAttributeValue(appliedItem, "ConstructionRemarks", "");
                    SetAttributeValue(appliedItem, "PanelRotation", "");
                    for (int i = 0; i < ItemTypeUpdater.OrderedPanelAttributeNames.Length;i++)
                    {
                        // Reverses the index, for example with 18 names: i = 0 gives 17 and i = 17
                        // gives 0.
                        int reverseOrder = (ItemTypeUpdater.OrderedPanelAttributeNames.Length - 1) - i;
                        SetAttributePriority(appliedItem, OrderedPanelAttributeNames[i], reverseOrder);
                    }
                }

            }

            catch (Exception e)
            {
                // Logging and swallowing the exception lets the model-wide loop continue with the
                // next element.
                LogUtility.LogEx(e);
            }

        }

        /// <summary>
        /// Posts get only default notes and unit values here. The pay-item values come from the
        /// renamed schema properties rather than being copied.
        /// </summary>
        private void AttachNewAttributesToPostElement(Element element)
        {
            try
            {
                var customItemHost = new CustomItemHost(element, false);

                //Get the appliedItem for the ID.
                var appliedItem = customItemHost.GetCustomItem(LibraryName, "SignPostIT");
                if (appliedItem != null)
                {
                    SetAttributeValue(appliedItem, "ConstructionRemarks", "");
                    SetAttributeValue(appliedItem, "DesignNotes","");
                    SetAttributeValue(appliedItem, "UnitOfMeasure", "EA");
                    for (int i = 0; i < ItemTypeUpdater.OrderedPostAttributeNames.Length; i++)
                    {
                        int reverseOrder = (ItemTypeUpdater.OrderedPostAttributeNames.Length - 1) - i;
                        SetAttributePriority(appliedItem, ItemTypeUpdater.OrderedPostAttributeNames[i], reverseOrder);
                    }
                }
            }
            catch (Exception e)
            {
                LogUtility.LogEx(e);
            }

        }


        /// <summary>
        /// Renames the SignPostIT properties PayName to PayItemNumber and PayItem to
        /// PayItemDescription. Each rename is attempted only if that old property is found.
        /// </summary>
        private void UpdatePostPropertyNames()
        {
            ItemTypeLibrary library;
            if (!ItemTypeUtility.TryGetItemTypeLibrary(SignsItemTypeLibrary.LibraryName, out library))
            {
                // Nothing was opened, so there is nothing to dispose on this path.
                return;
            }

            ItemType itemType;
            if (ItemTypeUtility.TryGetItemType(library, "SignPostIT", out itemType))
            {
                CustomProperty prop;
                if (ItemTypeUtility.TryGetItemTypeProperty(library, itemType,"PayName",out prop))
                {
                    ItemTypeUtility.TryChangePropertyName(library, itemType, prop, "PayItemNumber");
                }

                CustomProperty prop2;
                if (ItemTypeUtility.TryGetItemTypeProperty(library, itemType, "PayItem", out prop2))
                {
                    ItemTypeUtility.TryChangePropertyName(library, itemType, prop2, "PayItemDescription");
                }
            }
            library.Dispose();
        
        }

        /// <summary>
        /// Classifies each graphic element in the active model. An element that is a valid post is
        /// handled only as a post; anything that is neither a post nor a panel is left untouched.
        /// </summary>
        private void AttachNewAttributesToElements()
        {
            var modelElements = SignsApp.GetActiveDgnModel().GetGraphicElements();

            // The rename runs again before any instance is touched, so the applied items are read
            // against the renamed post properties.
            UpdatePostPropertyNames();
            foreach (var ele in modelElements)
            {
                var postItem = new PostItemType(ele);
                if (postItem.IsValid)
                {
                    AttachNewAttributesToPostElement(ele);
                    continue;
                }
                var panelItem = new PanelItemType(ele);
                if (panelItem.IsValid)
                {
                    AttachNewAttributesToPanelElement(ele);
                }
            }
        }

        /// <summary>
        /// Call order matters. Rename runs before the add steps so renamed properties are reused,
        /// and removal runs last so it only catches leftovers. Instances are updated only after all
        /// schema writes.
        /// </summary>
        public void UpdatePanelAndPostAttributes()
        {
            if (!SignsItemTypeLibrary.IsLibraryCreated())
            {
                return;
            }


            // Without SignPostIT the panel and connector item types are not updated either.
            if (!IsItemTypeCreated("SignPostIT"))
            {
                return;  // if signpostit hasn't been created then nothing to do
            }


            UpdatePostPropertyNames();
            AppendNewAttributesToPanelItemType();
            AppendNewAttributesToPostItemType();
            AppendNewAttributesToConnectorItemType();
            RemoveOldAttributesFromPostItemType();

            AttachNewAttributesToElements();

        }


    }
}
