/*
 * Builds and maintains a MicroStation item type for pavement-marking pay items, attaches it to
 * elements and reads it back. Create sets up the PavementMarkings library and its PMTIT item type,
 * or extends an existing type with a PayItems struct array. The updater methods later adjust the
 * Length expression and the Alignment property. Attach needs that library and type to exist and
 * otherwise returns without change; it applies or reuses a PMTIT instance, writes values from the
 * stripe chosen by Side, and appends pay-item entries from shared Program lists. Static readers
 * return a pay item's number or description, or an empty string when it is absent.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Common;
using Common.AECObjects;
using ItemTypeHelpers = DalvoLor.ItemTypeHelpers;


namespace PavementMarkingTool
{
    /// <summary>
    /// Each instance is bound to one Side string, which picks the stripe settings and the striping
    /// control list used when attaching. The static members work without an instance.
    /// </summary>
    internal class PayItemItemTypes
    {
        /// <summary>
        /// Gives this class an object through which it calls the BaseItemType array helpers
        /// (AppendArray, SetArrayStringPropertyValue, GetArrayCount, GetStringArrayPropertyValue);
        /// the nested baseTypes supplies no library, type or behavior of its own.
        /// </summary>
        BaseItemType baseItemTypeInstance = new baseTypes();

        /// <summary>
        /// Defaults to "inside", so pm resolves to Program.iStripe and pms falls through to
        /// Program.StripingControlList0.
        /// </summary>
        public PayItemItemTypes()
        {
            Side = "inside";
        }

        /// <summary>
        /// The side is stored as given; a value not matched in pm falls back to Program.oStripe,
        /// and one not matched in pms falls back to StripingControlList0.
        /// </summary>
        public PayItemItemTypes(string side)
        {
            Side = side;
        }

        static string PayItemName
        {
            get { return "PMTIT"; }
        }

        static string RpmPayItemName
        {
            get { return "PCGIT"; }
        }

        /// <summary>
        /// True when the element carries an instance of the PMTIT item type from the
        /// PavementMarkings library, whatever its property values.
        /// </summary>
        public static bool HasPayItemItemType(Bentley.DgnPlatformNET.Elements.Element element)
        {
            var customItemHost = new CustomItemHost(element, false);
            var customItem = customItemHost.GetCustomItem(LibraryName, PayItemName);

            return (customItem != null);
        }

        /// <summary>
        /// Converts the interop element first; a null element, or one that cannot be converted,
        /// counts as having no pay item.
        /// </summary>
        public static bool HasPayItemItemType(Bentley.Interop.MicroStationDGN.Element elem)
        {
            if (elem == null) return false;

            Bentley.DgnPlatformNET.Elements.Element element = Common.ElementUtility.GetElement(elem);
            if (element == null) return false;

            return HasPayItemItemType(element);
        }

        public static Bentley.Interop.MicroStationDGN.Element ActivePayItemElement { get; set; }

        public static Bentley.Interop.MicroStationDGN.Point3d ActivePoint3dOnPayItemElement { get; set; }

        public static string GetPayItemNumber(Bentley.Interop.MicroStationDGN.Element elem)
        {
            var dgnElement = Common.ElementUtility.GetElement(elem);
            return GetPayItemNumber(dgnElement);
        }

        /// <summary>
        /// Returns an empty string both when the PMTIT item is absent and when it has no
        /// PayItemNumber property, so callers cannot tell those cases apart from an empty stored
        /// value.
        /// </summary>
        public static string GetPayItemNumber(Element element)
        {
            var host = new CustomItemHost(element, false);
            var payItem = host.GetCustomItem(LibraryName, PayItemName);

            if (payItem == null) return string.Empty;

            IECPropertyValue propertyValue = payItem.GetPropertyValue("PayItemNumber");
            if (propertyValue == null) return string.Empty;

            return propertyValue.StringValue;
        }

        public static string GetPayItemDescription(Bentley.Interop.MicroStationDGN.Element elem)
        {
            var dgnElement = Common.ElementUtility.GetElement(elem);
            return GetPayItemDescription(dgnElement);
        }

        /// <summary>
        /// Works like GetPayItemNumber but reads PayItemDescription, with the same empty-string
        /// result for a missing item or property.
        /// </summary>
        public static string GetPayItemDescription(Element element)
        {
            var host = new CustomItemHost(element, false);
            var payItem = host.GetCustomItem(LibraryName, PayItemName);

            if (payItem == null) return string.Empty;

            IECPropertyValue propertyValue = payItem.GetPropertyValue("PayItemDescription");
            if (propertyValue == null) return string.Empty;

            return propertyValue.StringValue;
        }

        public static string GetRpmPayItemDescription(Bentley.Interop.MicroStationDGN.Element elem)
        {
            var dgnElement = Common.ElementUtility.GetElement(elem);
            return GetRpmPayItemDescription(dgnElement);
        }

        /// <summary>
        /// Reads PayItemDescription from the PCGIT item type instead of PMTIT; both come from the
        /// same library.
        /// </summary>
        public static string GetRpmPayItemDescription(Element element)
        {
            var host = new CustomItemHost(element, false);
            var payItem = host.GetCustomItem(LibraryName, RpmPayItemName);

            if (payItem == null) return string.Empty;

            IECPropertyValue propertyValue = payItem.GetPropertyValue("PayItemDescription");
            if (propertyValue == null) return string.Empty;

            return propertyValue.StringValue;
        }
        
        string Side { get; set; }

        /// <summary>
        /// Public and static so the readers above and the instance methods look up the same library
        /// name in the DGN file.
        /// </summary>
        public static string LibraryName
        {
            get { return "PavementMarkings"; }
        }

        /// <summary>
        /// Maps Side to one of the shared stripe objects on Program. For example "stripe03" gives
        /// Program.Stripe03 and "inside" gives Program.iStripe; any other string, including an
        /// unknown one, gives Program.oStripe.
        /// </summary>
        PavementMarking pm
        {
            get
            {
                if (Side == "stripe00")
                    return Program.Stripe00;
                if (Side == "stripe01")
                    return Program.Stripe01;
                if (Side == "stripe02")
                    return Program.Stripe02;
                if (Side == "stripe03")
                    return Program.Stripe03;
                if (Side == "stripe04")
                    return Program.Stripe04;
                if (Side == "stripe05")
                    return Program.Stripe05;
                if (Side == "inside")
                    return Program.iStripe;
                return Program.oStripe;
            }
        }

        /// <summary>
        /// Maps Side to a shared Program list of pending pay items. "stripe00" to "stripe05" select
        /// lists 0 to 5; every other value, including "inside", selects StripingControlList0.
        /// </summary>
        private List<PavementMarking> pms
        {
            get
            {
                if (Side == "stripe00")
                    return Program.StripingControlList0;
                if (Side == "stripe01")
                    return Program.StripingControlList1;
                if (Side == "stripe02")
                    return Program.StripingControlList2;
                if (Side == "stripe03")
                    return Program.StripingControlList3;
                if (Side == "stripe04")
                    return Program.StripingControlList4;
                if (Side == "stripe05")
                    return Program.StripingControlList5;
                return Program.StripingControlList0;
            }
        }

        /// <summary>
        /// Read from the user settings each time it is called, so a changed alignment name is used
        /// on the next attach without rebuilding this object.
        /// </summary>
        public string AssocAlignmentName
        {
            get { return Properties.Settings.Default.userAlignmentName;}
        }

        /// <summary>
        /// Looks up the first pay item in Program.aecdb whose ID equals the number exactly. For
        /// example an unknown number yields the text "NOTFOUND", which Attach then stores as the
        /// UnitOfMeasure value.
        /// </summary>
        string GetUnitOfMeasureFromAECMerge(string payitemnumber)
        {
            Common.AECObjects.PayItem payItem = Program.aecdb.payItems.FirstOrDefault(pitem => pitem.payItemID.ID == payitemnumber);
            if (payItem == null)
                return "NOTFOUND";

            return payItem.unitOfMeasure.units;
        }

        /// <summary>
        /// Returns false only when the element cannot be converted or has no PMTIT item; it returns
        /// true even when no Alignment property exists and nothing is written.
        /// </summary>
        public bool AttachAlignment(Bentley.Interop.MicroStationDGN.Element dgnElement)
        {
            var element = Common.ElementUtility.GetElement(dgnElement);
            if (element == null) return false;

            var host = new CustomItemHost(element, false);
            var item = host.GetCustomItem(LibraryName, PayItemName);

            if (item == null)
                return false;

            var propertyName = "Alignment";
            // The name is passed through EC name encoding before lookup, so it matches the stored
            // form of the property name.
            ECNameValidation.EncodeToValidName(ref propertyName, true);
            var piv = item.GetPropertyValue(propertyName);
            if (piv != null)
            {
                piv.StringValue = AssocAlignmentName;
                item.WriteChanges();
            }
            return true;
        }

        /// <summary>
        /// A null instance or a missing property leaves the element unchanged. Each successful set
        /// calls WriteChanges at once, so every property is persisted separately. Exceptions are
        /// logged and not rethrown, which lets a caller go on to set later properties.
        /// </summary>
        void SetPropertyStringValue(IDgnECInstance appliedItem, string propertyName, string propertyValue)
        {
            if (appliedItem == null) return;

            try
            {
                var item = appliedItem.GetPropertyValue(propertyName);
                if (item != null)
                {
                    item.StringValue = propertyValue;
                    appliedItem.WriteChanges();
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }

        /// <summary>
        /// Adds one struct entry to the PayItems array and fills both of its string members at the
        /// index that AppendArray returns.
        /// </summary>
        public void AppendPayItem(IDgnECInstance appliedItems, string payItemNumber, string payItemDescription)
        {
            int index = baseItemTypeInstance.AppendArray("PayItems", appliedItems);
            baseItemTypeInstance.SetArrayStringPropertyValue(appliedItems, "PayItems", index, "PayItemNumber", payItemNumber);
            baseItemTypeInstance.SetArrayStringPropertyValue(appliedItems, "PayItems", index, "PayItemDescription", payItemDescription);
        }

        /// <summary>
        /// Copies only the Id and Description of the marking into a new PayItems entry.
        /// </summary>
        public void AppendPayItems(IDgnECInstance appliedItems, PavementMarking payItems)
        {
            AppendPayItem(appliedItems,payItems.Id, payItems.Description);
         }

        /// <summary>
        /// Works on the interop element. Property names such as "Pay__x0020__Item" are the encoded
        /// forms of the spaced names created in CreatePayItemProperties.
        /// </summary>
        public void Attach(Bentley.Interop.MicroStationDGN.Element element)
        {
            try
            {

                Bentley.DgnPlatformNET.Elements.Element dgnElement = Common.ElementUtility.GetElement(element);

                // The unit of measure is looked up in the AEC data from the pay item of the stripe
                // selected by Side.
                string newpayitemnumber = pm.PavementPayItem.attributes.Id;
                string newUOM = GetUnitOfMeasureFromAECMerge(newpayitemnumber);

                // The library handle is disposed when the block ends. A missing library or PMTIT
                // type ends the method with nothing applied.
                using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                {
                    ItemType itemType = library?.GetItemTypeByName(PayItemName);
                    if (itemType == null)
                        return;

                    CustomItemHost host = new CustomItemHost(dgnElement, false);
                    IDgnECInstance item = host.GetCustomItem(LibraryName, PayItemName);
                    // An existing instance is reused, so calling Attach again overwrites the
                    // scalar values in place instead of adding a second item.
                    if (item == null)
                        item = host.ApplyCustomItem(itemType);

                    if (item == null)
                        return;

                    SetPropertyStringValue(item, "Pay__x0020__Item", newpayitemnumber);
                    SetPropertyStringValue(item, "UnitOfMeasure", newUOM);
                    SetPropertyStringValue(item, "PayItemNumber", newpayitemnumber);
                    SetPropertyStringValue(item, "Side", Side);

                    if (pm != null)
                    {
                        SetPropertyStringValue(item, "PayItemDescription", pm.PavementPayItem.attributes.Description);
                        SetPropertyStringValue(item, "Stripe__x0020__Length", pm.StripeLength.ToString());
                        SetPropertyStringValue(item, "Skip__x0020__Length", pm.SkipLength.ToString());
                    }

                    SetPropertyStringValue(item, "Alignment", AssocAlignmentName);

                    // Entries from Program.iStripes are appended first, then those from the
                    // Side-selected list; both go onto any PayItems entries already present on a
                    // reused instance.
                    if (Program.iStripes != null)
                    {
                        foreach (var payItem in Program.iStripes)
                        {
                            this.AppendPayItems(item, payItem);
                        }
                    }
                    if (pms != null)
                    {
                        // Inside this loop pm is the list entry, not the pm property.
                        foreach (var pm in pms)
                        {
                            AppendPayItems(item, pm);
                        }
                        // Clears the shared Program list after its entries are copied, so the next
                        // Attach on the same side does not append them again.
                        pms.Clear();
                    }
                }
            }
            catch (Exception e)
            {
                Program.LogEx(e);
            }
        }

        /// <summary>
        /// Same steps as the interop overload, but the element is already a DgnPlatform element.
        /// The pms parameter hides the pms property, so the appended entries come from the caller's
        /// collection only, Program.iStripes is not used, and the collection is left uncleared.
        /// </summary>
        public void Attach(Element element, ObservableCollection<PavementMarking> pms)
        {
            try
            {
                string newpayitemnumber = pm.PavementPayItem.attributes.Id;
                string newUOM = GetUnitOfMeasureFromAECMerge(newpayitemnumber);

                using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                {
                    ItemType itemType = library?.GetItemTypeByName(PayItemName);
                    if (itemType == null)
                        return;

                    CustomItemHost host = new CustomItemHost(element, false);
                    var item = host.GetCustomItem(LibraryName, PayItemName);
                    if (item == null)
                        item = host.ApplyCustomItem(itemType);

                    if (item == null)
                        return;

                    SetPropertyStringValue(item, "Pay__x0020__Item", newpayitemnumber);
                    SetPropertyStringValue(item, "UnitOfMeasure", newUOM);
                    SetPropertyStringValue(item, "PayItemNumber", newpayitemnumber);
                    SetPropertyStringValue(item, "Side", Side);

                    if (pm != null)
                    {
                        SetPropertyStringValue(item, "PayItemDescription", pm.PavementPayItem.attributes.Description);
                        SetPropertyStringValue(item, "Stripe__x0020__Length", pm.StripeLength.ToString());
                        SetPropertyStringValue(item, "Skip__x0020__Length", pm.SkipLength.ToString());
                    }

                    SetPropertyStringValue(item, "Alignment", AssocAlignmentName);

                    foreach (var newpm in pms)
                    {
                        this.AppendPayItems(item, newpm);
                    }
                }
            }
            catch (Exception e)
            {
                Program.LogEx(e);
            }
        }

        /// <summary>
        /// Leaves the Length property unchanged when its expression already mentions
        /// LinearElement_Length; otherwise sets the expression and writes the whole library.
        /// </summary>
        void UpdateLengthPropertyExpression(ItemType itemType)
        {
            CustomProperty lengthProperty = itemType.GetPropertyByName("Length");
            if (!String.IsNullOrEmpty(lengthProperty.Expression) &&
                lengthProperty.Expression.Contains("LinearElement_Length"))
                return;

            lengthProperty.SetExpression("this.GetElement().LinearElement_Length");
            itemType.Library.Write();
        }

        /// <summary>
        /// Ensures a PayItemStruct custom type with two string members exists in the library,
        /// reusing one already there, and adds a PayItems array of that struct to the item type
        /// when missing. The priority is set and the library written even when PayItems already
        /// existed.
        /// </summary>
        public void AddPayItemsAttributeToItemType(ItemTypeLibrary library, ref ItemType itemType, int priority)
        {
            CustomProperty payItemsProperty = itemType.GetPropertyByName("PayItems");
            if (payItemsProperty == null)
            {
                CustomPropertyType payItemsStruct = library.GetCustomTypeByName("PayItemStruct");
                if (payItemsStruct == null)
                {
                    payItemsStruct = library.AddCustomType("PayItemStruct");
                    var payitemNumber = payItemsStruct.AddProperty("PayItemNumber");
                    payitemNumber.Type = CustomProperty.TypeKind.String;
                    var payitemDescription = payItemsStruct.AddProperty("PayItemDescription");
                    payitemDescription.Type = CustomProperty.TypeKind.String;
                }
                payItemsProperty = itemType.AddProperty("PayItems");
                payItemsProperty.Type = CustomProperty.TypeKind.Custom;
                payItemsProperty.CustomType = payItemsStruct;
                payItemsProperty.IsArray = true;
            }
            payItemsProperty.Priority = priority;
            library.Write();
        }

        /// <summary>
        /// Does nothing when the item type already has a PayItems property, so running it on an
        /// already extended type changes nothing.
        /// </summary>
        public void payItemsAttach(ItemType itemTypes, ItemTypeLibrary Library)
        {
            CustomProperty payItemsProperty = itemTypes.GetPropertyByName("PayItems");
            if (payItemsProperty != null)
                return;
            
            // These priorities order the properties from PayItemNumber at 10 down to Alignment at
            // 1, and put PayItems at 6 between UnitOfMeasure and Side.
            BaseItemType.SetPropertyPriority(itemTypes, "PayItemNumber", 10);
            BaseItemType.SetPropertyPriority(itemTypes, "PayItemDescription", 9);
            BaseItemType.SetPropertyPriority(itemTypes, "UnitOfMeasure",7);
            AddPayItemsAttributeToItemType(Library, ref itemTypes, 6);
            BaseItemType.SetPropertyPriority(itemTypes, "Side",5);
            BaseItemType.SetPropertyPriority(itemTypes, "Length", 4);            
            BaseItemType.SetPropertyPriority(itemTypes, "Stripe Length",3);
            BaseItemType.SetPropertyPriority(itemTypes, "Skip Length", 2);
            BaseItemType.SetPropertyPriority(itemTypes, "Alignment",1);

            payItemsProperty = itemTypes.AddProperty("PayItems");
            payItemsProperty.Type = CustomProperty.TypeKind.Custom;
            payItemsProperty.DefaultValue = "";
            payItemsProperty.IsArray = true;
            payItemsProperty.Priority = 8;
            Library.Write();
        }

        /// <summary>
        /// When PMTIT already exists it is only extended through payItemsAttach and the method
        /// returns. Otherwise the full set of properties is created and the library is written once
        /// at the end. Errors are logged, not thrown.
        /// </summary>
        void CreatePayItemProperties(ItemTypeLibrary library)
        {
            try
            {
                if (library == null)
                    return;

                ItemType itemType = library?.GetItemTypeByName(PayItemName);

                if (itemType != null)
                {                    
                    payItemsAttach(itemType, library);
                    return;
                }
                
                itemType = library?.AddItemType(PayItemName);
                if (itemType == null)
                {
                    Program.Log("ERROR CREATING ITEM TYPE AND PROPERTIES: " + PayItemName);
                    return;
                }
                
                CustomProperty propertyPayItem = itemType.AddProperty("PayItemNumber");
                propertyPayItem.Type = CustomProperty.TypeKind.String;
                propertyPayItem.DefaultValue = "";
                propertyPayItem.Priority = 10;
                
                CustomProperty propertyDescription = itemType.AddProperty("PayItemDescription");
                propertyDescription.Type = CustomProperty.TypeKind.String;
                propertyDescription.DefaultValue = "";
                propertyDescription.Priority = 9;

                // PayItems is added before the remaining properties, which also writes the library
                // once partway through building the type.
                AddPayItemsAttributeToItemType(library,ref itemType,6);
                                
                CustomProperty propertyUOM = itemType.AddProperty("UnitOfMeasure");
                propertyUOM.Type = CustomProperty.TypeKind.String;
                // New instances show "LF" until Attach writes the value looked up from the AEC
                // data.
                propertyUOM.DefaultValue = "LF";
                propertyUOM.Priority = 7;

                CustomProperty propertyPayItemRename = itemType.AddProperty("Pay Item");
                propertyPayItemRename.Type = CustomProperty.TypeKind.String;
                propertyPayItemRename.DefaultValue = "";
                propertyPayItemRename.Priority = 6;            

                CustomProperty propertySide = itemType.AddProperty("Side");
                propertySide.Type = CustomProperty.TypeKind.String;
                propertySide.DefaultValue = "";
                propertySide.Priority = 5;

                CustomProperty propertyLength = itemType.AddProperty("Length");
                propertyLength.Type = CustomProperty.TypeKind.String;
                propertyLength.DefaultValue = "";
                // Length is computed from the element's linear length, not set by Attach;
                // UpdateLengthPropertyExpression later restores this expression on types that lack
                // it.
                propertyLength.SetExpression("this.GetElement().LinearElement_Length");
                propertyLength.Priority = 4;

                CustomProperty propertyStripeLength = itemType.AddProperty("Stripe Length");
                propertyStripeLength.Type = CustomProperty.TypeKind.String;
                propertyStripeLength.DefaultValue = "";
                propertyStripeLength.Priority = 3;

                CustomProperty propertySkipLength = itemType.AddProperty("Skip Length");
                propertySkipLength.Type = CustomProperty.TypeKind.String;
                propertySkipLength.DefaultValue = "";
                propertySkipLength.Priority = 2;

                CustomProperty propertyAlignment = itemType.AddProperty("Alignment");
                propertyAlignment.Type = CustomProperty.TypeKind.String;
                propertyAlignment.DefaultValue = "";
                propertyAlignment.Priority = 1;

                library.Write();
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }


        /// <summary>
        /// Returns true when the library already exists (after extending it) and also after a
        /// creation attempt, whether or not CreateNewLibrary succeeded; false comes only from an
        /// exception.
        /// </summary>
        public bool Create()
        {
            try
            {
                string error;

                using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
                {
                    if (library != null)
                    {
                        CreatePayItemProperties(library);
                        return true;
                    }


                    // The new library is created and then fetched again by name, and the PMTIT
                    // type is built only when that fetch returns a library.
                    if (ItemTypeHelpers.CreateNewLibrary(LibraryName, out error))
                    {
                        using (ItemTypeLibrary newLibrary = ItemTypeHelpers.GetItemTypeLibarayByName(LibraryName))
                        {
                            if (newLibrary != null)
                            {                          
                                CreatePayItemProperties(newLibrary);
                            }
                        }
                    }
                }
                return true;
            } catch (Exception ex)
            {
                Program.LogEx(ex);
            }
            return false;
        }


        /// <summary>
        /// Works on the active DGN file; a missing library or PMTIT type leaves everything
        /// unchanged.
        /// </summary>
        public void LengthExpressionUpdater()
        {        
            using (var library = ItemTypeLibrary.FindByName(LibraryName, Program.ActiveDgnFile))
            {
                if (library != null)
                {
                    ItemType itemType = library?.GetItemTypeByName(PayItemName);
                    if (itemType == null)
                        return;
                    UpdateLengthPropertyExpression(itemType);
                }
            }
        }

        /// <summary>
        /// The library is looked up in the given file, but the elements updated come from
        /// Program.ActiveDgnModel.
        /// </summary>
        public void AlignmentPropertyUpdater(DgnFile dgnFile)
        {
            using (var library = ItemTypeLibrary.FindByName(LibraryName, dgnFile))
            {
                if (library != null)
                {
                    ItemType itemType = library?.GetItemTypeByName(PayItemName);
                    if (itemType == null)
                        return;
                    // Existing elements are updated only when CreateNewProperty reports true; all
                    // graphic elements of the active model are passed on.
                    if (AssocUtility.CreateNewProperty(itemType, "Alignment"))
            {
                ModelElementsCollection col = Program.ActiveDgnModel.GetGraphicElements();
                AssocUtility.UpdateElementsWithNewProperty(itemType, LibraryName, PayItemName, "Alignment", col);
            }
        }
            }
        }

        /// <summary>
        /// Wraps each entry of the marking's PayItems in a new PavementMarking. A null marking or a
        /// null PayItems list gives an empty list, never null.
        /// </summary>
        public List<PavementMarking> GetPayItems(PavementMarking pavementMarking)
        {
            var payitems = new List<PavementMarking>();

            if (pavementMarking != null && pavementMarking.PayItems != null)
            {
                foreach (var payitem in pavementMarking.PayItems)
                {
                    payitems.Add(new PavementMarking(payitem));
                }
            }

            return payitems;
        }

        /// <summary>
        /// Returns an empty list when either argument is null, and keeps the entries read before an
        /// exception, since the exception is logged and the partial list returned.
        /// </summary>
        public List<PavementMarking> GetPayItemsFromAppliedItem(IDgnECInstance appliedItem, PavementMarking pavementMarking)
        {
            var payitems = new List<PavementMarking>();

            if (appliedItem == null || pavementMarking == null)
                return payitems;

            try
            {                
                int count = baseItemTypeInstance.GetArrayCount("PayItems", appliedItem);
                for (int i = 0; i < count; i++)
                {
                    // These reads take the array name and index, not the instance; they go through
                    // the same baseItemTypeInstance on which GetArrayCount was just called for
                    // appliedItem.
                    string payItemNumber = baseItemTypeInstance.GetStringArrayPropertyValue("PayItems", i, "PayItemNumber");
                    string payItemDescription = baseItemTypeInstance.GetStringArrayPropertyValue("PayItems", i, "PayItemDescription");

                    // Entries whose number or description is empty are skipped. The PayItem that
                    // is added carries both values.
                    if (!String.IsNullOrEmpty(payItemNumber) && !String.IsNullOrEmpty(payItemDescription))
                    {
                        Common.PayItem payitem = new Common.PayItem { attributes = new Common.Attributes() };
                        payitem.attributes.Id = payItemNumber;
                        payitem.attributes.Description = payItemDescription;
                        payitems.Add(new PavementMarking(payitem));
                    }
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }

            return payitems;
        }

        /// <summary>
        /// A no-op subclass with null library and type names that exists so BaseItemType's array
        /// helpers can be called through an instance; its overrides do nothing.
        /// </summary>
        public class baseTypes : BaseItemType
        {
            public override string LibraryName => null;
            public override string TypeName => null;
            public override void CreateItemType()
            {
            }

            public override void HideProperties()
            {
            }

            public override void SetPropertiesIsReadOnly(bool isReadOnly)
            {
            }
        }

    }
}
