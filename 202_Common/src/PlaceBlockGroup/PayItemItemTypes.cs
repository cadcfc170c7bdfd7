/*
 * Creates and fills the item types that this tool attaches to placed cells, all kept in one item
 * type library in the active design file. The Create methods look up that library, make it if
 * absent, and add the pay item, load center or light pole item type with string properties and
 * display priorities; the pay item type also gets a PayItems array of a two-field struct. The
 * Attach methods map an interop element to a DgnPlatform element by its 64-bit ID, apply the
 * matching item if it is not yet on the element, and write values into it. Pay item values come
 * from user settings or from PayItemUtility's per-position slots. Block lists kept on Program feed
 * the PayItems array and are emptied afterwards, and Create must run before Attach can find an
 * item type to apply.
 */
namespace PlaceBlockGroup
{
    using Bentley.DgnPlatformNET;
    using Bentley.DgnPlatformNET.DgnEC;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using Common;
    using static CellJustification;
    using Properties;
    using System;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using Element = Bentley.Interop.MicroStationDGN.Element;

    internal class PayItemItemTypes
    {
        /// <summary>
        /// Chooses which settings, which PayItemUtility slot and which Program block list Attach
        /// uses; the parameterless constructor sets Center.
        /// </summary>
        private CellPosition CellPosition { get; set; }
        /// <summary>
        /// Holds the pay item last read by Attach on the non-custom path; only Attach reads it.
        /// </summary>
        private Common.PayItem PayItem { get; set; }

        /// <summary>
        /// These names are used both to create the item types and to look them up on elements, so
        /// creation and every lookup must agree; with a changed name, lookups no longer find items
        /// that were applied under the old one.
        /// </summary>
        public static string LoadCenterItemName { get { return "PCGITLoadCenter"; } }
        public static string LightPoleItemName { get { return "PCGITLightPoles"; } }
        public static string PayItemName { get { return "PCGIT"; } }
        public static string LibraryName { get { return "PavementMarkings"; } }
        public PayItemItemTypes() { CellPosition = CellPosition.Center; }
        public PayItemItemTypes(CellPosition cellPosition) { CellPosition = cellPosition; }
        public bool AttachAlignment(Element element)
        {
            // The interop element's ID64 is wrapped in an ElementId so the same element can be
            // found in the active DgnPlatform model; if it is not in that model the method returns
            // false.
            var msId = element.ID64;
            var id = new ElementId(ref msId);
            var activeModel = Program.ActiveDgnModel;
            var docelm = activeModel.FindElementById(id);
            if (docelm == null)
                return false;
            // This only edits an item that is already applied and never applies the PCGIT item, so
            // an element without it yields false.
            var item = new CustomItemHost(docelm, false).GetCustomItem(LibraryName, PayItemName);
            if (item == null)
                return false;
            string name = "Alignment";
            // Property names are EC-encoded before lookup, as every property lookup in this class
            // does.
            ECNameValidation.EncodeToValidName(ref name, true);
            var dt = item.GetPropertyValue(name);
            // A missing Alignment property is not treated as a failure: the method still returns
            // true without writing.
            if (dt!= null)
            {
                dt.StringValue = AssocUtility.AssocAlignmentName;
                item.WriteChanges();
            }
            return true;
        }
        /// <summary>
        /// Upgrades an existing PCGIT item type that lacks PayItems and returns at once if it
        /// already has one. Otherwise it moves the four string properties to priorities 4 down to 1
        /// and adds PayItems at 5 as a custom-kind array with no custom type set. Because PayItems
        /// then exists, AddPayItemsAttributeToItemType only sets its priority and writes the
        /// library, and the message box asks the user to switch the type to PayItemStruct by hand.
        /// </summary>
        public void payItemsAttach(ref ItemType itemTypes, ItemTypeLibrary Library)
        {
            var item = itemTypes.GetPropertyByName("PayItems");
            if (item != null)
                return;

            SetPropertyPriority(itemTypes, "PayItemNumber", 4);
            SetPropertyPriority(itemTypes, "PayItemDescription", 3);
            SetPropertyPriority(itemTypes, "UnitOfMeasure", 2);
            SetPropertyPriority(itemTypes, "Alignment", 1);

            var property = itemTypes.AddProperty("PayItems");
            property.Type = CustomProperty.TypeKind.Custom;
            property.DefaultValue = "";
            property.IsArray = true;
            property.Priority = 5;
           
            AddPayItemsAttributeToItemType(Library, ref itemTypes, 5);
            Library.Write();
            MessageBox.Show("Please update PayItems property from text to PayItemStruct in the Item Type menu under PCGIT before using the program.");
        }
        /// <summary>
        /// Either upgrades the existing PCGIT type through payItemsAttach or builds it from scratch
        /// and writes the library. Priorities run from PayItems at 5 down to Alignment at 1, the
        /// same order the upgrade path sets.
        /// </summary>
        private void CreatePayItemProperties(ItemTypeLibrary library)
        {
            if (library == null)
                return;

            // payItemsAttach itself returns early when PayItems is present, so running Create
            // again on an up-to-date library adds nothing.
            var itemType = library?.GetItemTypeByName(PayItemName);
            if (itemType != null)
            {
                payItemsAttach(ref itemType, library);
                return;
            }


            // AddItemType can return null; that case is only logged and nothing is written.
            itemType = library?.AddItemType(PayItemName);
            if (itemType == null)
            {
                Program.Log("ERROR CREATING ITEM TYPE AND PROPERTIES: " + PayItemName);
                return;
            }
            // AddPayItemsAttributeToItemType adds PayItems as an array of PayItemStruct first;
            // SetArrayProperty then finds it and leaves it as it is.
            AddPayItemsAttributeToItemType(library, ref itemType, 5);
            SetArrayProperty(ref itemType, "PayItems", 5);

            // SetProperty adds without checking for an existing name, which holds here because the
            // type was just created.
            SetProperty(ref itemType, "PayItemNumber", 4);
            SetProperty(ref itemType, "PayItemDescription", 3);
            SetProperty(ref itemType, "UnitOfMeasure", 2);
            SetProperty(ref itemType, "Alignment", 1);

            library.Write();
        }
        /// <summary>
        /// Creates the load center item type with a single Number string property, but only when
        /// the type is absent; an existing type is left as it is, not upgraded.
        /// </summary>
        private void CreateLoadCenterProperties(ItemTypeLibrary library)
        {
            if (library == null)
                return;

            var itemType = library?.GetItemTypeByName(LoadCenterItemName);
            if (itemType != null)
                return;

            itemType = library?.AddItemType(LoadCenterItemName);
            if (itemType == null)
            {
                Program.Log("ERROR CREATING ITEM TYPE AND PROPERTIES: " + LoadCenterItemName);
                return;
            }

            SetProperty(ref itemType, "Number", 1);

            library.Write();
        }
        /// <summary>
        /// Uses the same pattern as the load center: skip if present, else add 21 string properties
        /// whose priorities follow list order from 1 to 21. AttachLightPole resets these same names
        /// with one call per property.
        /// </summary>
        private void CreateLightPoleProperties(ItemTypeLibrary library)
        {
            if (library == null)
                return;

            var itemType = library?.GetItemTypeByName(LightPoleItemName);
            if (itemType != null)
                return;

            itemType = library?.AddItemType(LightPoleItemName);
            if (itemType == null)
            {
                Program.Log("ERROR CREATING ITEM TYPE AND PROPERTIES: " + LightPoleItemName);
                return;
            }

            SetProperty(ref itemType, "Number", 1);
            SetProperty(ref itemType, "StationLTRT", 2);
            SetProperty(ref itemType, "SetbackLocation", 3);
            SetProperty(ref itemType, "Owner", 4);
            SetProperty(ref itemType, "MaintainingAgency", 5);
            SetProperty(ref itemType, "Type", 6);
            SetProperty(ref itemType, "ArmLength", 7);
            SetProperty(ref itemType, "ArmRise", 8);
            SetProperty(ref itemType, "NoOfLuminaires", 9);
            SetProperty(ref itemType, "LuminType", 10);
            SetProperty(ref itemType, "LuminMakeModel", 11);
            SetProperty(ref itemType, "LuminLumens", 12);
            SetProperty(ref itemType, "LuminIES", 13);
            SetProperty(ref itemType, "LuminCCT", 14);
            SetProperty(ref itemType, "LuminMountingHeight", 15);
            SetProperty(ref itemType, "LuminTilt", 16);
            SetProperty(ref itemType, "LuminAngle", 17);
            SetProperty(ref itemType, "LuminWatts", 18);
            SetProperty(ref itemType, "LuminVolts", 19);
            SetProperty(ref itemType, "LoadCenterNo", 20);
            SetProperty(ref itemType, "CircuitNo", 21);

            library.Write();
        }


        /// <summary>
        /// Changes a property's priority only if the property exists; a missing name is skipped
        /// without error.
        /// </summary>
        public static void SetPropertyPriority(ItemType itemType, string name, int priority)
        {
            var property = itemType.GetPropertyByName(name);
            if (property != null)
                property.Priority = priority;
        }
        /// <summary>
        /// Adds a string property with an empty default. Callers pass the item type by ref, but it
        /// is never reassigned here.
        /// </summary>
        private CustomProperty SetProperty(ref ItemType itemType, string propertyName, int priority)
        {
            var property = itemType.AddProperty(propertyName);
            property.Type = CustomProperty.TypeKind.String;
            property.DefaultValue = "";
            property.Priority = priority;
            return property;
        }
        /// <summary>
        /// Adds the property as a custom-kind array only when no property of that name exists. An
        /// existing property, whatever its type, is returned unchanged, with its priority left as
        /// it was.
        /// </summary>
        private CustomProperty SetArrayProperty(ref ItemType itemType, string propertyName, int priority)
        {
            var property = itemType.GetPropertyByName(propertyName);
            if (property == null)
            {
                property = itemType.AddProperty(propertyName);
                property.Type = CustomProperty.TypeKind.Custom;
                property.DefaultValue = "";
                property.IsArray = true;
                property.Priority = priority;
            }
            return property;
        }

        /// <summary>
        /// Finds the library in the active file; if it is found, adds the light pole type and
        /// returns. Otherwise it creates the library, reopens it by name and adds the type there.
        /// The result is true whenever no exception is thrown, including when library creation
        /// reports failure; false comes only after an exception has been logged.
        /// </summary>
        public bool CreateLightPole()
        {
            try
            {
                string message = string.Empty;

                using (var library= ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                { 
                    if (library != null)
                    {
                        CreateLightPoleProperties(library);
                        return true;
                    }

                    // The message from library creation is logged only when creation succeeds.
                    if (ItemTypeUtility.CreateNewLibrary(LibraryName, out message))
                    {
                        Program.Log(message);
                        // The new library is fetched by name through ItemTypeUtility rather than
                        // taken from the null lookup, and its own using block disposes it.
                        using (var newLibrary = ItemTypeUtility.GetItemTypeLibarayByName(LibraryName))
                        {
                            if (newLibrary != null)
                            {
                                CreateLightPoleProperties(newLibrary);
                            }
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
            return false;
        }
        /// <summary>
        /// Follows the same flow as CreateLightPole, for the load center item type.
        /// </summary>
        public bool CreateLoadCenter()
        {
            try
            {
                string message = string.Empty;

                using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                {
                    if (library != null)
                    {
                        CreateLoadCenterProperties(library);
                        return true;
                    }

                    if (ItemTypeUtility.CreateNewLibrary(LibraryName, out message))
                    {
                        Program.Log(message);
                        using (var newLibrary = ItemTypeUtility.GetItemTypeLibarayByName(LibraryName))
                        {
                            if (newLibrary != null)
                            {
                                CreateLoadCenterProperties(newLibrary);
                            }
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
            return false;
        }
        /// <summary>
        /// Follows the same flow for the pay item type; this is the path that adds the PayItems
        /// array or upgrades an older type to have one.
        /// </summary>
        public bool Create()
        {
            try
            {

                string message = string.Empty;

                using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                {
                    if (library != null)
                    {
                        CreatePayItemProperties(library);
                        return true;
                    }

                    if (ItemTypeUtility.CreateNewLibrary(LibraryName, out message))
                    {
                        Program.Log(message);
                        using (var newLibrary = ItemTypeUtility.GetItemTypeLibarayByName(LibraryName))
                        {
                            if (newLibrary != null)
                            {
                                CreatePayItemProperties(newLibrary);
                            }
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
            return false;
        }
        /// <summary>
        /// Adds the Alignment property to the PCGIT type in the given file's library. Only when
        /// AssocUtility reports that the property was created does it walk the graphic elements to
        /// update them. The library comes from dgnFile, but the elements come from
        /// Program.ActiveDgnModel.
        /// </summary>
        public void AlignmentPropertyUpdater(DgnFile dgnFile)
        {
            using (ItemTypeLibrary library = ItemTypeLibrary.FindByName(LibraryName, dgnFile))
            {
                if (library != null)
                {
                    ItemTypeLibrary lib = library;
                    var itemType = lib?.GetItemTypeByName(PayItemName);
                    if (itemType == null)
                        return;

                    if (AssocUtility.CreateNewProperty(itemType, "Alignment"))
                    {
                        ModelElementsCollection graphicElements = Program.ActiveDgnModel.GetGraphicElements();
                        AssocUtility.UpdateElementsWithNewProperty(itemType, LibraryName, PayItemName, "Alignment", graphicElements);
                    }

                }
            }
        }

        /// <summary>
        /// Treats a name whose trimmed length is exactly 2 as non-standard, logs it and returns
        /// true. For example " EA " trims to "EA", length 2, so it returns true, while "EACH"
        /// returns false. The ref argument is not changed.
        /// </summary>
        private bool CaptureNonStandardName(ref string nam)
        {
            if (nam.Trim().Length == 2)
            {
                Program.Log("Non-standard unit of measure name: " + nam);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Applies the light pole item to the element if it is absent, then writes an empty string
        /// to each of its 21 properties, so an item already present is reset as well. If the
        /// library or the item type is missing it returns without applying anything, and exceptions
        /// are logged rather than thrown.
        /// </summary>
        public void AttachLightPole(Element element)
        {
            try
            {
                var msId = element.ID64;
                var id = new ElementId(ref msId);
                var activeModel = Program.ActiveDgnModel;
                var docelm = activeModel.FindElementById(id);

                ItemType itemType;
                using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                {
                    itemType = library?.GetItemTypeByName(LightPoleItemName);
                    if (itemType == null)
                        return;

                    var itemHost = new CustomItemHost(docelm, false);
                    IDgnECInstance appliedItem = itemHost.GetCustomItem(LibraryName, LightPoleItemName);
                    if (appliedItem == null)
                    {
                        //Item was not applied so apply it and edit it
                        appliedItem = itemHost.ApplyCustomItem(itemType);
                    }
                    // This second null check covers ApplyCustomItem failing to return an instance.
                    if (appliedItem == null)
                        return;

                    ApplyPropertyNameValue(ref appliedItem, "Number", "");
                    ApplyPropertyNameValue(ref appliedItem, "StationLTRT", "");
                    ApplyPropertyNameValue(ref appliedItem, "SetbackLocation", "");
                    ApplyPropertyNameValue(ref appliedItem, "Owner", "");
                    ApplyPropertyNameValue(ref appliedItem, "MaintainingAgency", "");
                    ApplyPropertyNameValue(ref appliedItem, "Type", "");
                    ApplyPropertyNameValue(ref appliedItem, "ArmLength", "");
                    ApplyPropertyNameValue(ref appliedItem, "ArmRise", "");
                    ApplyPropertyNameValue(ref appliedItem, "NoOfLuminaires", "");
                    ApplyPropertyNameValue(ref appliedItem, "LuminType", "");
                    ApplyPropertyNameValue(ref appliedItem, "LuminMakeModel", "");
                    ApplyPropertyNameValue(ref appliedItem, "LuminLumens", "");
                    ApplyPropertyNameValue(ref appliedItem, "LuminIES", "");
                    ApplyPropertyNameValue(ref appliedItem, "LuminCCT", "");
                    ApplyPropertyNameValue(ref appliedItem, "LuminMountingHeight", "");
                    ApplyPropertyNameValue(ref appliedItem, "LuminTilt", "");
                    ApplyPropertyNameValue(ref appliedItem, "LuminAngle", "");
                    ApplyPropertyNameValue(ref appliedItem, "LuminWatts", "");
                    ApplyPropertyNameValue(ref appliedItem, "LuminVolts", "");
                    ApplyPropertyNameValue(ref appliedItem, "LoadCenterNo", "");
                    ApplyPropertyNameValue(ref appliedItem, "CircuitNo", "");
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// Encodes the name, sets the string value and writes the instance, so each call commits
        /// one change on its own; a name with no matching property is skipped without error.
        /// </summary>
        private void ApplyPropertyNameValue(ref IDgnECInstance appliedItem, string propName, string propVal)
        {
            string name = propName;
            ECNameValidation.EncodeToValidName(ref name, true);
            var dt = appliedItem.GetPropertyValue(name);

            if (dt != null)
            {
                dt.StringValue = propVal;
                appliedItem.WriteChanges();
            }
        }

        /// <summary>
        /// Uses the same apply-or-reuse flow as AttachLightPole, for the load center item.
        /// ApplyPropertyNameValue writes only when the encoded name matches a property on the item.
        /// </summary>
        public void AttachLoadCenter(Element element)
        {
            try
            {
                var msId = element.ID64;
                var id = new ElementId(ref msId);
                var activeModel = Program.ActiveDgnModel;
                var docelm = activeModel.FindElementById(id);

                ItemType itemType;
                using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                {
                    itemType = library?.GetItemTypeByName(LoadCenterItemName);
                    if (itemType == null)
                        return;

                    var itemHost = new CustomItemHost(docelm, false);
                    IDgnECInstance appliedItem = itemHost.GetCustomItem(LibraryName, LoadCenterItemName);
                    if (appliedItem == null)
                    { 
                        //Item was not applied so apply it and edit it
                        appliedItem = itemHost.ApplyCustomItem(itemType);
                    }
                    if (appliedItem == null)
                        return;

                    ApplyPropertyNameValue(ref appliedItem, "Load Center Number", "");
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        /// <summary>
        /// Only when PayItems is missing, creates the PayItemStruct custom type with PayItemNumber
        /// and PayItemDescription string members and adds PayItems as an array of it. It then sets
        /// the priority and writes the library whether or not anything was added.
        /// </summary>
        public void AddPayItemsAttributeToItemType(ItemTypeLibrary library, ref ItemType itemType, int priority)
        {
            var property = itemType.GetPropertyByName("PayItems");
            if (property == null)
            {
                var valueType = library.AddCustomType("PayItemStruct");
                valueType.AddProperty("PayItemNumber").Type = CustomProperty.TypeKind.String;
                valueType.AddProperty("PayItemDescription").Type = CustomProperty.TypeKind.String;

                property = itemType.AddProperty("PayItems");
                property.Type = CustomProperty.TypeKind.Custom;
                property.CustomType = valueType;
                property.IsArray = true;
            }
            property.Priority = priority;
            library.Write();
        }
        /// <summary>
        /// Builds an access string for one struct member of one array element, for example
        /// PayItems, 2 and PayItemNumber give "PayItems[2].PayItemNumber", then sets the value and
        /// writes the instance at once.
        /// </summary>
        public void SetArrayStringPropertyValue(IDgnECInstance appliedItem, string arrayName, int index, string name, string value)
        {
            string key = string.Format("{0}[{1}].{2}", arrayName, index, name);
            appliedItem.SetAsString(key, value);
            appliedItem.WriteChanges();
        }
        /// <summary>
        /// Adds one empty element to the named array, writes the instance and returns the element's
        /// zero-based index: an array with 2 entries grows to 3 and returns 2. On an exception it
        /// logs and returns -1.
        /// </summary>
        public int AppendArray(string arrayName, IDgnECInstance appliedItem)
        {
            try
            {
                var values = appliedItem.GetOrCreateArray(arrayName);
                if (values == null)
                {
                    MessageBox.Show("PayItems cant be created or accessed.");
                }
                #region Add ItemType
                // Add new item to array 
                values.Add();
                appliedItem.WriteChanges();
                #endregion Add ItemType

                return values.Count - 1;
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
            return -1;
        }
        /// <summary>
        /// Appends one struct element and fills both of its members at the new index; each member
        /// set writes the instance separately.
        /// </summary>
        public void AppendPayItem(IDgnECInstance appliedItem, string payItemNumber, string payItemDescription)
        {
            var n = AppendArray("PayItems",  appliedItem);
            SetArrayStringPropertyValue(appliedItem, "PayItems", n, "PayItemNumber", payItemNumber);
            SetArrayStringPropertyValue(appliedItem, "PayItems", n, "PayItemDescription", payItemDescription);
        }
        /// <summary>
        /// Maps a Block's Id and Description to the struct's number and description members.
        /// </summary>
        public void AppendPayItems(IDgnECInstance appliedItem, Block payItem)
        {           
            AppendPayItem(appliedItem, payItem.Id, payItem.Description);
        }
        /// <summary>
        /// Writes pay item data onto the element's PCGIT item, applying the item first if it is
        /// absent. Values come from user settings when any custom draw flag is on; otherwise they
        /// come from PayItemUtility for this CellPosition, with the unit looked up by pay item
        /// number. The four string properties are then set, and the block list for this position is
        /// appended to PayItems and cleared.
        /// </summary>
        public void Attach(Element element)
        {
            string payItemNumber = "";
            string payItemName = "";
            string UOM = "";
            string attrb = "";
            ObservableCollection<Block> blkList = new ObservableCollection<Block>();
            ObservableCollection<Block> blkList1 = new ObservableCollection<Block>();
            ObservableCollection<Block> blkList2 = new ObservableCollection<Block>();
            // The new collections are replaced here by Program's lists, so the locals refer to the
            // same collections that are cleared later.
            blkList = Program.BlockItemTypesList;
            blkList1 = Program.BlockItemTypesListUpStream;
            blkList2 = Program.BlockItemTypesListDownStream;

            // Any one of the three flags being on selects the custom values for the current
            // position, even when that position's own flag is off.
            if (Settings.Default.userCustomCenterDraw || Settings.Default.userCustomUpstreamDraw || Settings.Default.userCustomDownstreamDraw)
            {
                if (CellPosition == CellPosition.Center)
                {
                    payItemNumber = Settings.Default.userCustomCenterPayItemNumber;
                    payItemName = Settings.Default.userCustomCenterPayItemDesc;
                    UOM = Settings.Default.userCustomCenterUOM;
                }
                if (CellPosition == CellPosition.Upstream)
                {
                    payItemNumber = Settings.Default.userCustomUpstreamPayItemNumber;
                    payItemName = Settings.Default.userCustomUpstreamPayItemDesc;
                    UOM = Settings.Default.userCustomUpstreamUOM;
                }
                if (CellPosition == CellPosition.Downstream)
                {
                    payItemNumber = Settings.Default.userCustomDownstreamPayItemNumber;
                    payItemName = Settings.Default.userCustomDownstreamPayItemDesc;
                    UOM = Settings.Default.userCustomDownstreamUOM;
                }
            }
            else
            {
                // With no pay item stored for this position, the method returns before touching
                // the element.
                PayItem = PayItemUtility.GetPayItem(CellPosition);
                if (PayItem == null) { return; }
                payItemNumber = PayItem.attributes.Id;
                Program.Log("Payitem Description: " + PayItem.attributes.Description);
                payItemName = PayItem.attributes.Description;
                // The unit of measure is not kept on the pay item; it comes from a lookup keyed by
                // the pay item number.
                UOM = PayItemDBUtility.GetUnitOfMeasureFromAECMerge(payItemNumber);
            }


            try
            {
                var msId = element.ID64;
                var id = new ElementId(ref msId);
                var activeModel = Program.ActiveDgnModel;
                var docelm = activeModel.FindElementById(id);

                ItemType itemType;
                using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                {
                    // A missing library or PCGIT type ends the method without applying anything,
                    // so Create must have run for this file.
                    itemType = library?.GetItemTypeByName(PayItemName);
                    if (itemType == null)
                        return;

                    var itemHost = new CustomItemHost(docelm, false);

                    IDgnECInstance appliedItem = itemHost.GetCustomItem(LibraryName, PayItemName);
                    if(appliedItem == null)
                    { 
                        //Item was not applied so apply it and edit it
                        appliedItem = itemHost.ApplyCustomItem(itemType);
                    }
                    if (appliedItem == null)
                        return;
                    #region Edit ItemType 
                    // Each property is written and committed on its own; a property absent from an
                    // older item type is skipped.
                    attrb = "PayItemDescription";

                    ECNameValidation.EncodeToValidName(ref attrb, true);

                    IECPropertyValue dt = appliedItem.GetPropertyValue(attrb);
                    if (dt != null)
                    {
                        dt.StringValue = payItemName;
                        appliedItem.WriteChanges();
                    }

                    attrb = "UnitOfMeasure";
                    ECNameValidation.EncodeToValidName(ref attrb, true);
                    dt = appliedItem.GetPropertyValue(attrb);
                    if (dt != null)
                    {
                        dt.StringValue = UOM;
                        appliedItem.WriteChanges();
                    }

                    attrb = "PayItemNumber";
                    ECNameValidation.EncodeToValidName(ref attrb, true);
                    dt = appliedItem.GetPropertyValue(attrb);
                    if (dt != null)
                    {
                        dt.StringValue = payItemNumber;
                        appliedItem.WriteChanges();
                    }

                    attrb = "Alignment";
                    ECNameValidation.EncodeToValidName(ref attrb, true);
                    
                    dt = appliedItem.GetPropertyValue(attrb);
                    if (dt != null)
                    {
                        // The alignment value is read from AssocUtility's shared state rather than
                        // from the pay item.
                        dt.StringValue = AssocUtility.AssocAlignmentName;
                        appliedItem.WriteChanges();
                    }

                    // Add PayItems sets based on cellPosition.
                    if (CellPosition == CellPosition.Center)
                    {
                        // Entries are appended after any already in PayItems rather than replacing
                        // them; the shared list is cleared afterwards so the next placement starts
                        // empty.
                        if (blkList != null)
                        {
                            foreach (Block b1 in blkList)
                            {
                                AppendPayItems(appliedItem, b1);
                            }
                        }
                        // The clear goes through Program's property, the same collection blkList
                        // refers to, so it must come after the loop; clearing while enumerating
                        // would throw.
                        if (Program.BlockItemTypesList != null) { Program.BlockItemTypesList.Clear(); }
                    }

                    // Upstream uses the same append-then-clear sequence with Program's upstream
                    // list.
                    if (CellPosition == CellPosition.Upstream)
                    {
                        if (blkList1 != null)
                        {
                            foreach (Block b in blkList1)
                            {
                                AppendPayItems(appliedItem, b);
                            }
                        }
                        if (Program.BlockItemTypesListUpStream != null) { Program.BlockItemTypesListUpStream.Clear(); }
                    }
                    // Downstream uses the same sequence with Program's downstream list; only one
                    // of the three branches matches a given CellPosition.
                    if (CellPosition == CellPosition.Downstream)
                    {
                        if (blkList2 != null)
                        {
                            foreach (Block b2 in blkList2)
                            {
                                AppendPayItems(appliedItem, b2);
                            }
                        }
                        if (Program.BlockItemTypesListDownStream != null) { Program.BlockItemTypesListDownStream.Clear(); }
                    }
                }
                #endregion Edit ItemType
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
    }

    /// <summary>
    /// Holds one selected pay item per cell position as static shared state; Attach reads it
    /// through GetPayItem when custom settings are off.
    /// </summary>
    public static class PayItemUtility
    {
        public static Common.PayItem UpstreamPayItem { get; set; }
        public static Common.PayItem CenterPayItem { get; set; }
        public static Common.PayItem DownstreamPayItem { get; set; }
        /// <summary>
        /// Any position other than the three named ones yields null, and Attach then returns
        /// without attaching anything.
        /// </summary>
        public static Common.PayItem GetPayItem(CellPosition cellPosition)
        {
            switch (cellPosition)
            {
                case CellPosition.Center:
                    return CenterPayItem;
                case CellPosition.Downstream:
                    return DownstreamPayItem;
                case CellPosition.Upstream:
                    return UpstreamPayItem;
                default:
                    return null;
            }
        }
    }
}
