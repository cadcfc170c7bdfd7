/*
 * Wraps one MicroStation element together with the custom item (a DgnEC instance of a named item
 * type) attached to it, and offers helpers for reading and writing that item's properties.
 * Subclasses supply the library and type names plus the schema-building and display rules. The
 * base class finds the item type in the active DGN file's library, applies or removes the item,
 * and commits each change by replacing the element in its model. The element constructor looks up
 * an existing item, Attach creates one, and Detach or DeleteFromModel clears it. Most instance
 * accessors read AppliedItem directly, so they expect IsValid to be true first.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;

namespace PavementMarkingTool
{
    public abstract class BaseItemType
    {
        /// <summary>
        /// Set only by the element constructor. With the parameterless constructor it stays null,
        /// so CellName, CellPayItemNumbers and CellSnapOrigin return their empty defaults, while
        /// ElementId reads from it without a check.
        /// </summary>
        protected Element element;

        public abstract string LibraryName { get; }

        public abstract string TypeName { get; }

        public abstract void CreateItemType();

        public abstract void SetPropertiesIsReadOnly(bool isReadOnly);

        public abstract void HideProperties();

        /// <summary>
        /// True while AppliedItem holds an instance: after the constructor found one or Attach
        /// created one, and until Detach or DeleteFromModel clears it.
        /// </summary>
        public bool IsValid
        {
            get { return AppliedItem != null; }
        }

        protected Element Element
        {
            get { return element; }
        }

        public ElementId ElementId
        {
            get { return Element.ElementId; }
        }

        public BaseItemType()
        {
        }

        /// <summary>
        /// GetAppliedItem turns any lookup failure into null, so an element that lacks this item
        /// type gives a wrapper with IsValid false instead of an exception.
        /// </summary>
        public BaseItemType(Element element)
        {
            this.element = element;
            AppliedItem = GetAppliedItem();
        }

        /// <summary>
        /// Applies a new item to the element and keeps it. When ApplyCustomItem returns null,
        /// AppliedItem becomes null and IsValid turns false.
        /// </summary>
        public void Attach()
        {
            AppliedItem = CreateAppliedItem();
        }

        /// <summary>
        /// The instance used by every non-static property accessor except
        /// SetArrayStringPropertyValue and AppendArray, which use the instance they are given. It
        /// is null whenever IsValid is false.
        /// </summary>
        private IDgnECInstance AppliedItem { get; set; }

        /// <summary>
        /// Scans the library's item types in order and returns the first whose Name matches
        /// TypeName exactly (ordinal, case-sensitive comparison), or null when none does.
        /// </summary>
        protected ItemType GetItemType()
        {
            ItemType found = null;
            foreach (ItemType itemType in GetItemTypeLibarayByName().ItemTypes)
            {
                if (itemType.Name == TypeName)
                {
                    found = itemType;
                    break;
                }
            }
            return found;
        }

        /// <summary>
        /// The item is first applied to the element in memory. ScheduleChanges attaches the new
        /// instance to the element, and ReplaceInModel then writes the element back over its own
        /// model copy so the scheduled change is committed. A null instance returns before any
        /// model write.
        /// </summary>
        protected IDgnECInstance CreateAppliedItem()
        {
            ItemType itemType = GetItemType();
            Element target = element;
            IDgnECInstance instance = new CustomItemHost(target, false).ApplyCustomItem(itemType);
            if (instance == null)
                return instance;

            instance.ScheduleChanges(target);
            target.ReplaceInModel(element);
            return instance;
        }

        /// <summary>
        /// Does nothing without an item. Otherwise it schedules removal of the instance, commits it
        /// by replacing the element with itself, and clears AppliedItem so later calls see IsValid
        /// false.
        /// </summary>
        public void Detach()
        {
            if (!IsValid)
                return;

            Element target = Element;
            AppliedItem.ScheduleDelete(target);
            target.ReplaceInModel(Element);
            AppliedItem = null;
        }

        /// <summary>
        /// Any exception thrown by the lookup is caught and reported as null, the same result
        /// callers get when no item exists.
        /// </summary>
        protected IDgnECInstance GetAppliedItem()
        {
            try
            {
                return new CustomItemHost(element, false).GetCustomItem(LibraryName, TypeName);
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Looks in the file that is active in the session, which is not necessarily the file that
        /// holds the element.
        /// </summary>
        private ItemTypeLibrary GetItemTypeLibarayByName()
        {
            return ItemTypeLibrary.FindByName(LibraryName, Session.Instance.GetActiveDgnFile());
        }

        /// <summary>
        /// Missing properties are skipped silently. Each successful set calls WriteChanges at once,
        /// so several sets mean several writes.
        /// </summary>
        protected void SetStringPropertyValue(string name, string value)
        {
            IECPropertyValue propertyValue = AppliedItem.GetPropertyValue(name);
            if (propertyValue != null)
            {
                propertyValue.StringValue = value;
                AppliedItem.WriteChanges();
            }
        }

        protected void SetDoublePropertyValue(string name, double value)
        {
            IECPropertyValue propertyValue = AppliedItem.GetPropertyValue(name);
            if (propertyValue != null)
            {
                propertyValue.DoubleValue = value;
                AppliedItem.WriteChanges();
            }
        }

        /// <summary>
        /// Returns string.Empty both when the property is not found (value keeps its initial empty
        /// string) and when it exists but yields no string value.
        /// </summary>
        protected string GetStringPropertyValue(string name)
        {
            string value = string.Empty;
            IECPropertyValue propertyValue = AppliedItem.FindPropertyValue(name, false, false, false);
            if (propertyValue != null && !propertyValue.TryGetStringValue(out value))
                return string.Empty;

            return value;
        }

        /// <summary>
        /// Mirrors GetStringPropertyValue: it returns 0 when the property is missing or holds no
        /// double.
        /// </summary>
        protected double GetDoublePropertyValue(string name)
        {
            double value = 0d;
            IECPropertyValue propertyValue = AppliedItem.FindPropertyValue(name, false, false, false);
            if (propertyValue != null && !propertyValue.TryGetDoubleValue(out value))
                return 0d;

            return value;
        }

        /// <summary>
        /// Targets the instance passed in rather than AppliedItem. The access string addresses one
        /// struct member of one array entry; for example, arrayName "PayItems", index 2 and name
        /// "PayItemNumber" give "PayItems[2].PayItemNumber".
        /// </summary>
        public void SetArrayStringPropertyValue(IDgnECInstance appliedItem, string arrayName, int index, string name, string value)
        {
            string accessString = string.Format("{0}[{1}].{2}", arrayName, index, name);
            appliedItem.SetAsString(accessString, value);
            appliedItem.WriteChanges();
        }

        /// <summary>
        /// Uses the same access-string form as above, writes to AppliedItem and commits with
        /// WriteChanges.
        /// </summary>
        public void SetArrayPropertyValue(string arrayName, int index, string name, string value)
        {
            string accessString = string.Format("{0}[{1}].{2}", arrayName, index, name);
            AppliedItem.SetAsString(accessString, value);
            AppliedItem.WriteChanges();
        }

        /// <summary>
        /// Integer counterpart of SetArrayPropertyValue; SetIntegerArrayPropertyValue below
        /// performs the same steps.
        /// </summary>
        public void SetArrayIntegerPropertyValue(string arrayName, int index, string name, int value)
        {
            string accessString = string.Format("{0}[{1}].{2}", arrayName, index, name);
            AppliedItem.SetInteger(accessString, value);
            AppliedItem.WriteChanges();
        }

        public string GetStringArrayPropertyValue(string arrayName, int index, string name)
        {
            string accessString = string.Format("{0}[{1}].{2}", arrayName, index, name);
            return AppliedItem.GetAsString(accessString);
        }

        /// <summary>
        /// GetInteger yields a nullable value, so an unset or absent entry reads as 0.
        /// </summary>
        public int GetIntegerArrayPropertyValue(string arrayName, int index, string name)
        {
            string accessString = string.Format("{0}[{1}].{2}", arrayName, index, name);
            int? value = AppliedItem.GetInteger(accessString);
            if (!value.HasValue)
                return 0;

            return value.Value;
        }

        public void SetIntegerArrayPropertyValue(string arrayName, int index, string name, int value)
        {
            string accessString = string.Format("{0}[{1}].{2}", arrayName, index, name);
            AppliedItem.SetInteger(accessString, value);
            AppliedItem.WriteChanges();
        }

        /// <summary>
        /// The ICollection cast supplies the entry count, and an absent array counts as 0.
        /// </summary>
        public int GetArrayCount(string arrayName, IDgnECInstance appliedItem)
        {
            IECArrayValue array = AppliedItem.GetArray(arrayName);
            if (array == null)
                return 0;

            return ((ICollection)array).Count;
        }

        /// <summary>
        /// No-op when the array does not exist; otherwise it removes the entry at index and writes
        /// the change.
        /// </summary>
        public void RemoveArrayItem(string arrayName, int index)
        {
            IECArrayValue array = AppliedItem.GetArray(arrayName);
            if (array == null)
                return;

            array.RemoveAt(index);
            AppliedItem.WriteChanges();
        }

        /// <summary>
        /// Creates the array if needed, appends one empty entry and returns that entry's index. For
        /// example, an array with 3 entries grows to 4 and the method returns 3, ready for
        /// SetArrayStringPropertyValue on the same instance.
        /// </summary>
        public int AppendArray(string arrayName, IDgnECInstance appliedItem)
        {
            IECArrayValue array = appliedItem.GetOrCreateArray(arrayName);
            array.Add();
            appliedItem.WriteChanges();
            return ((ICollection)array).Count - 1;
        }

        /// <summary>
        /// Writes one log line per property access string, numbered from 0 in enumeration order.
        /// </summary>
        protected void LogPropertyNames(IDgnECInstance ecInstance)
        {
            IEnumerator<IECPropertyValue> enumerator = ecInstance.GetEnumerator(true, true);
            int index = 0;
            while (enumerator.MoveNext())
            {
                Program.Log(string.Format("property[{0}] = {1}", index, enumerator.Current.AccessString));
                index++;
            }
        }

        /// <summary>
        /// Defines the PayItems property only when the item type lacks it: a PayItemStruct custom
        /// type with PayItemNumber and PayItemDescription string members, and PayItems as an array
        /// of that struct. In both cases the priority is applied and the library is written.
        /// </summary>
        public void AddPayItemsAttributeToItemType(ItemTypeLibrary library, ItemType itemType, int priority)
        {
            CustomProperty payItems = itemType.GetPropertyByName("PayItems");
            if (payItems == null)
            {
                CustomPropertyType payItemStruct = library.AddCustomType("PayItemStruct");
                payItemStruct.AddProperty("PayItemNumber").Type = CustomProperty.TypeKind.String;
                payItemStruct.AddProperty("PayItemDescription").Type = CustomProperty.TypeKind.String;
                payItems = itemType.AddProperty("PayItems");
                payItems.Type = CustomProperty.TypeKind.Custom;
                payItems.CustomType = payItemStruct;
                payItems.IsArray = true;
            }
            payItems.Priority = priority;
            library.Write();
        }

        /// <summary>
        /// Adds the property only when it is missing; an existing property keeps its type, default
        /// and pick list even if the arguments differ. The library is not written here.
        /// </summary>
        public static void AddStringProperty(ItemType itemType, string name, string value = "", string pickListName = "")
        {
            CustomProperty property = itemType.GetPropertyByName(name);
            if (property == null)
            {
                property = itemType.AddProperty(name);
                property.Type = CustomProperty.TypeKind.String;
                property.DefaultValue = value;
                property.PickListName = pickListName;
            }
        }

        /// <summary>
        /// Same add-if-missing rule as AddStringProperty, for an integer property.
        /// </summary>
        public static void AddIntegerProperty(ItemType itemType, string name, int value = 0)
        {
            CustomProperty property = itemType.GetPropertyByName(name);
            if (property == null)
            {
                property = itemType.AddProperty(name);
                property.Type = CustomProperty.TypeKind.Integer;
                property.DefaultValue = value;
            }
        }

        /// <summary>
        /// Same add-if-missing rule, for a double property.
        /// </summary>
        public static void AddDoubleProperty(ItemType itemType, string name, double value = 0d)
        {
            CustomProperty property = itemType.GetPropertyByName(name);
            if (property == null)
            {
                property = itemType.AddProperty(name);
                property.Type = CustomProperty.TypeKind.Double;
                property.DefaultValue = value;
            }
        }

        /// <summary>
        /// Leaves unknown names alone and does not write the library itself.
        /// </summary>
        public static void SetPropertyPriority(ItemType itemType, string name, int priority)
        {
            CustomProperty property = itemType.GetPropertyByName(name);
            if (property != null)
            {
                property.Priority = priority;
            }
        }

        /// <summary>
        /// Clearing AppliedItem turns IsValid false once the element is gone.
        /// </summary>
        public void DeleteFromModel()
        {
            Element.DeleteFromModel();
            AppliedItem = null;
        }

        /// <summary>
        /// Empty when there is no element or the element is not a cell header.
        /// </summary>
        public string CellName
        {
            get
            {
                if (Element == null)
                    return string.Empty;

                CellHeaderElement cell = Element as CellHeaderElement;
                if (cell == null)
                    return string.Empty;

                return cell.CellName;
            }
        }

        /// <summary>
        /// Collects the text of every text part in each direct text-node child of the cell, in
        /// child order. Other children and deeper nesting are not searched, and a missing or
        /// non-cell element gives an empty list.
        /// </summary>
        public List<string> CellPayItemNumbers
        {
            get
            {
                List<string> numbers = new List<string>();
                if (Element == null)
                    return numbers;

                CellHeaderElement cell = Element as CellHeaderElement;
                if (cell == null)
                    return numbers;

                foreach (Element child in cell.GetChildren())
                {
                    TextNodeElement textNode = child as TextNodeElement;
                    if (textNode != null)
                    {
                        foreach (TextPartId partId in textNode.GetTextPartIds(default(TextQueryOptions)))
                        {
                            TextBlock textBlock = textNode.GetTextPart(partId);
                            numbers.Add(textBlock.ToString());
                        }
                    }
                }
                return numbers;
            }
        }

        /// <summary>
        /// Returns the default point (0,0,0) when no cell is present, otherwise the cell's snap
        /// origin.
        /// </summary>
        public DPoint3d CellSnapOrigin
        {
            get
            {
                DPoint3d origin = default(DPoint3d);
                if (Element == null)
                    return origin;

                CellHeaderElement cell = Element as CellHeaderElement;
                if (cell == null)
                    return origin;

                cell.GetSnapOrigin(out origin);
                return origin;
            }
        }

        /// <summary>
        /// Changes the IsReadOnly flag on the item type's EC class definition, so it affects that
        /// property's definition rather than only this element. A missing class or property is
        /// ignored.
        /// </summary>
        public void SetPropertyIsReadOnly(string propertyName, bool isReadOnly)
        {
            IECClass ecClass = GetItemType().ECClass;
            if (ecClass == null)
                return;

            IECProperty property = ecClass[propertyName];
            if (property == null)
                return;

            property.IsReadOnly = isReadOnly;
        }

        /// <summary>
        /// Asks the EC property pane to hide the named property of the item type's class; unknown
        /// names are ignored.
        /// </summary>
        public void HideProperty(string propertyName)
        {
            IECClass ecClass = GetItemType().ECClass;
            if (ecClass == null)
                return;

            IECProperty property = ecClass[propertyName];
            if (property == null)
                return;

            ECPropertyPane.HideProperty(property);
        }

        /// <summary>
        /// Removes a custom struct type from the library and writes the library. It does nothing
        /// when either the library or the type is missing.
        /// </summary>
        public void DeleteStruct(string structName)
        {
            ItemTypeLibrary library = GetItemTypeLibarayByName();
            if (library == null)
                return;

            CustomPropertyType customType = library.GetCustomTypeByName(structName);
            if (customType != null)
            {
                library.RemoveCustomType(customType);
                library.Write();
            }
        }
    }
}
