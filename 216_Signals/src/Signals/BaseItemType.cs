/*
 * Wraps one DGN element together with the custom item (an EC instance) of a single item type that
 * is attached to it, where derived classes name the item type through LibraryName and TypeName.
 * The constructors resolve the element and look up an existing item, and IsValid reports whether
 * one was found. Attach creates and persists the item, Detach removes it, and the property
 * accessors read or write the private AppliedItem, committing each write with WriteChanges. The
 * static Add*Property helpers build item type definitions and never overwrite a property that
 * already exists. The Cell* properties inspect cell headers and their children independently of
 * any item.
 */
using Bentley.DgnPlatformNET;

using Bentley.DgnPlatformNET.DgnEC;

using Bentley.DgnPlatformNET.Elements;

using Bentley.ECObjects.Instance;

using Bentley.ECObjects.Schema;

using Bentley.ECObjects.UI;

using Bentley.Interop.MicroStationDGN;

using Bentley.MstnPlatformNET;

using Common;
using Element = Bentley.DgnPlatformNET.Elements.Element;
using TextNodeElement = Bentley.DgnPlatformNET.Elements.TextNodeElement;
using ShapeElement = Bentley.DgnPlatformNET.Elements.ShapeElement;
using ComplexShapeElement = Bentley.DgnPlatformNET.Elements.ComplexShapeElement;



using System;



namespace Signals

{

    internal abstract class BaseItemType

    {

        /// <summary>
        /// The wrapped element. It stays null after the parameterless constructor, so members that
        /// read ElementId or cell data need one of the other constructors.
        /// </summary>
        protected Element element;
        /// <summary>
        /// LibraryName and TypeName are read by GetAppliedItem from the base constructors, so
        /// overrides must return usable values before the derived constructor body runs.
        /// </summary>
        public abstract string LibraryName { get; set; }

        public abstract string TypeName { get; set; }


        public abstract void CreateItemType();

        public abstract void HideProperties();



        /// <summary>
        /// True only while AppliedItem holds an instance: after a successful lookup or Attach, and
        /// before Detach or DeleteFromModel.
        /// </summary>
        public bool IsValid

        {

            get

            {

                return AppliedItem is not null;

            }

        }



        protected Element Element

        {

            get

            {

                return element;

            }

        }



        public ElementId ElementId

        {

            get

            {

                return Element.ElementId;

            }

        }



        public BaseItemType()

        {

        }



        /// <summary>
        /// Converts the interop element's 64-bit id into an ElementId, then resolves the managed
        /// element from that id before looking up its item.
        /// </summary>
        public BaseItemType(Bentley.Interop.MicroStationDGN.Element e)

        {

            long ID64 = e.ID64;

            var id = new ElementId(ref ID64);

            element = ElementUtility.FindElementById((long)id);

            AppliedItem = GetAppliedItem();

        }



        public BaseItemType(Element element)

        {

            this.element = element;

            AppliedItem = GetAppliedItem();

        }



        public void Attach()

        {

            AppliedItem = CreateAppliedItem();

        }



        /// <summary>
        /// The item instance every property accessor works on. Accessors other than PropertyDefined
        /// and Detach dereference it directly, so callers should check IsValid first.
        /// </summary>
        private IDgnECInstance AppliedItem

        {
            get; set;

        }



        /// <summary>
        /// Returns the first item type in the library whose Name equals TypeName by case-sensitive
        /// comparison. It returns null when the library is missing or no type matches.
        /// </summary>
        protected ItemType GetItemType()

        {

            ItemType myitemtype = null;

            ItemTypeLibrary itl = GetItemTypeLibarayByName();

            if (itl is null)

                return null;

            foreach (var thisItemType in itl.ItemTypes)

            {

                if (thisItemType.Name == TypeName)

                {

                    myitemtype = thisItemType;

                    break;

                }

            }



            return myitemtype;

        }



        /// <summary>
        /// Applies the item type to the element but neither schedules changes nor replaces the
        /// element in the model. It also leaves AppliedItem unchanged, so the returned instance is
        /// only held by the caller.
        /// </summary>
        protected IDgnECInstance CreateTemporaryAppliedItem()

        {

            ItemType myitemtype = GetItemType();

            var targetElement = element;

            CustomItemHost customItemHost = new(targetElement, false);

            IDgnECInstance myaddedItem = customItemHost.ApplyCustomItem(myitemtype);

            return myaddedItem;

        }



        /// <summary>
        /// Used by Attach. It creates the item type on demand, applies it, and persists the result
        /// by scheduling the change on the element and replacing it in the model.
        /// </summary>
        protected IDgnECInstance CreateAppliedItem()

        {

            ItemType myitemtype = GetItemType();

            // When the type is not found, a SignalItemType is built and CreateMissedItemType is
            // called, and then the lookup runs again.
            if (myitemtype is null)

            {

                SignalItemType itemType = new();

                itemType.CreateMissedItemType();

                myitemtype = GetItemType();

            }

            var targetElement = element;

            CustomItemHost customItemHost = new(targetElement, false);

            IDgnECInstance myaddedItem = customItemHost.ApplyCustomItem(myitemtype);

            // A null result returns before anything is written, so Attach stores null and IsValid
            // becomes false.
            if (myaddedItem is null)

            {

                return myaddedItem;

            }



            myaddedItem.ScheduleChanges(targetElement);

            // The scheduled instance change only reaches the file through this replace. Dropping
            // it would leave the item out of the model.
            _ = targetElement.ReplaceInModel(element);

            return myaddedItem;

        }



        /// <summary>
        /// Does nothing when no item is attached. Otherwise it schedules the item's deletion,
        /// commits it through ReplaceInModel, and clears AppliedItem so IsValid turns false.
        /// </summary>
        public void Detach()

        {
            if (!IsValid)

                return;

            Element e = Element;

            AppliedItem.ScheduleDelete(e);

            _ = e.ReplaceInModel(Element);

            AppliedItem = null;

        }



        /// <summary>
        /// Any exception thrown while reading the custom item is swallowed and reported as null,
        /// which makes IsValid false rather than failing the constructor.
        /// </summary>
        protected IDgnECInstance GetAppliedItem()

        {

            try

            {

                CustomItemHost customItemHost = new(element, false);

                IDgnECInstance myaddedItem = customItemHost.GetCustomItem(LibraryName, TypeName);

                return myaddedItem;

            }

            catch

            {

                return null;

            }



        }



        /// <summary>
        /// Searches only the active DGN file of the session, so the result follows whichever file
        /// is active at the time of the call.
        /// </summary>
        private ItemTypeLibrary GetItemTypeLibarayByName()

        {

            var activeFile = Session.Instance.GetActiveDgnFile();

            ItemTypeLibrary itl = ItemTypeLibrary.FindByName(LibraryName, activeFile);

            return itl;

        }



        /// <summary>
        /// Writes a string value and commits it immediately. Both the assignment and WriteChanges
        /// happen inside the callback passed to OnValidObject.
        /// </summary>
        protected void SetPropertyValue(string name, string value)

        {

            var prop = AppliedItem.GetPropertyValue(name);

            ObjectUtility.OnValidObject(prop, () =>

            {

                prop.StringValue = value;

                AppliedItem.WriteChanges();

            });
        }



        protected string GetPropertyValue(string name)

        {

            // Starts as an empty string and stays empty unless the callback runs and
            // TryGetStringValue succeeds. A missing or non-string property therefore reads as "".
            var retstring = string.Empty;

            var property = AppliedItem.FindPropertyValue(name, false, false, false);

            ObjectUtility.OnValidObject(property, () =>

            {

                if (!property.TryGetStringValue(out retstring))

                {

                    retstring = string.Empty;

                }

            });



            return retstring;

        }



        /// <summary>
        /// Builds an access string of the form array[index].member. For example, ("Heads", 2,
        /// "Color") gives "Heads[2].Color", and the value is committed right away.
        /// </summary>
        public void SetArrayStringPropertyValue(string arrayName, int index, string name, string value)

        {

            var arrayproperty = string.Format(@"{0}[{1}].{2}", arrayName, index, name);

            AppliedItem.SetAsString(arrayproperty, value);

            AppliedItem.WriteChanges();
        }



        public void SetArrayIntegerPropertyValue(string arrayName, int index, string name, int value)

        {

            var arrayproperty = string.Format(@"{0}[{1}].{2}", arrayName, index, name);

            AppliedItem.SetInteger(arrayproperty, value);


            AppliedItem.WriteChanges();
        }



        public void SetArrayDoublePropertyValue(string arrayName, int index, string name, double value)

        {

            var arrayproperty = string.Format(@"{0}[{1}].{2}", arrayName, index, name);

            AppliedItem.SetDouble(arrayproperty, value);
            var testingvalue = AppliedItem.GetPropertyValue(arrayproperty);

            string stringValue = testingvalue.StringValue;

            string xmlstringvalue = testingvalue.XmlStringValue;



            AppliedItem.WriteChanges();
        }



        public string GetStringArrayPropertyValue(string arrayName, int index, string name)

        {

            var arrayproperty = string.Format(@"{0}[{1}].{2}", arrayName, index, name);

            return AppliedItem.GetAsString(arrayproperty);

        }



        /// <summary>
        /// GetInteger yields a nullable value, and a null result is reported as 0, so an unset
        /// member cannot be told apart from a stored 0.
        /// </summary>
        public int GetIntegerArrayPropertyValue(string arrayName, int index, string name)

        {

            var arrayproperty = string.Format(@"{0}[{1}].{2}", arrayName, index, name);

            return AppliedItem.GetInteger(arrayproperty) ?? 0;

        }



        /// <summary>
        /// Like the integer getter, a null double is reported as 0.0.
        /// </summary>
        public double GetDoubleArrayPropertyValue(string arrayName, int index, string name)

        {

            var arrayproperty = string.Format(@"{0}[{1}].{2}", arrayName, index, name);

            return AppliedItem.GetDouble(arrayproperty) ?? 0.0;

        }



        public void SetIntegerArrayPropertyValue(string arrayName, int index, string name, int value)

        {

            var arrayproperty = string.Format(@"{0}[{1}].{2}", arrayName, index, name);

            AppliedItem.SetInteger(arrayproperty, value);



            AppliedItem.WriteChanges();

        }



        public void SetDoubleArrayPropertyValue(string arrayName, int index, string name, double value)

        {

            var arrayproperty = string.Format(@"{0}[{1}].{2}", arrayName, index, name);

            AppliedItem.SetDouble(arrayproperty, value);



            AppliedItem.WriteChanges();

        }



        /// <summary>
        /// A missing array counts as 0 entries.
        /// </summary>
        public int GetArrayCount(string arrayName)

        {

            var items = AppliedItem.GetArray(arrayName);

            return items is null ? 0 : items.Count;

        }





        /// <summary>
        /// A missing array is a no-op. Otherwise the entry is removed, later indices shift down by
        /// one, and the change is committed.
        /// </summary>
        public void RemoveArrayItem(string arrayName, int index)

        {

            var items = AppliedItem.GetArray(arrayName);

            if (items is null)

            {

                return;

            }



            items.RemoveAt(index);

            AppliedItem.WriteChanges();

        }



        /// <summary>
        /// Creates the struct array if needed, adds one entry, and returns its index. For example,
        /// with 2 existing entries, Count becomes 3 and the method returns 2.
        /// </summary>
        public int AppendArray(string arrayName)

        {

            var items = AppliedItem.GetOrCreateStructArray(arrayName);

            items.Add();

            AppliedItem.WriteChanges();

            return items.Count - 1;

        }



        /// <summary>
        /// Writes each property access string of the instance through LogError, numbered from 0, to
        /// list the names an instance exposes.
        /// </summary>
        protected void LogPropertyNames(IDgnECInstance ecInstance)

        {

            var items = ecInstance.GetEnumerator(true, true);

            int count = 0;

            while (items.MoveNext())

            {

                LogUtility.LogError($"property[{count}] = {items.Current.AccessString}");

                count++;

            }
        }



        /// <summary>
        /// Adds a string property with its default value and pick list only when no property of
        /// that name exists. An existing property keeps its old type and default.
        /// </summary>
        public static void AddStringProperty(ItemType itemType, string name, string value = "", string pickListName = "")

        {

            CustomProperty customProperty = itemType.GetPropertyByName(name);

            if (customProperty is null)

            {

                customProperty = itemType.AddProperty(name);

                customProperty.Type = CustomProperty.TypeKind.String;

                customProperty.DefaultValue = value;

                customProperty.PickListName = pickListName;

            }

        }



        /// <summary>
        /// Same add-if-absent rule. The unit is built from ecunitName only when the property is
        /// new.
        /// </summary>
        public static void AddDoubleProperty(ItemType itemType, string name, string ecunitName, double value = 0.0)

        {

            CustomProperty customProperty = itemType.GetPropertyByName(name);

            if (customProperty is null)

            {

                customProperty = itemType.AddProperty(name);

                customProperty.Type = CustomProperty.TypeKind.Double;

                customProperty.DefaultValue = value;

                customProperty.Units = new DgnECUnit(ecunitName);

            }

        }



        public static void AddIntegerProperty(ItemType itemType, string name, int value = 0)

        {

            CustomProperty customProperty = itemType.GetPropertyByName(name);

            if (customProperty is null)

            {

                customProperty = itemType.AddProperty(name);

                customProperty.Type = CustomProperty.TypeKind.Integer;

                customProperty.DefaultValue = value;

            }

        }



        /// <summary>
        /// Silently does nothing when the named property does not exist.
        /// </summary>
        public static void SetPropertyPriority(ItemType itemType, string name, int priority)

        {

            CustomProperty customProperty = itemType.GetPropertyByName(name);

            if (customProperty is not null)

                customProperty.Priority = priority;

        }



        /// <summary>
        /// Deletes the element itself from the model and clears AppliedItem. The element field
        /// still refers to the deleted element.
        /// </summary>
        public void DeleteFromModel()

        {

            Element.DeleteFromModel();

            AppliedItem = null;

        }



        /// <summary>
        /// A normal cell header yields its own name, and a parametric cell yields the name of its
        /// cell definition. Any other element, or no element, yields an empty string.
        /// </summary>
        public virtual string CellName

        {

            get

            {

                if (Element is null)

                    return string.Empty;

                CellHeaderElement cellHeader1 = Element as CellHeaderElement;

                if (cellHeader1 is not null)

                    return cellHeader1.CellName;

                ParametricCellElement parametricCell1 = Element as ParametricCellElement;

                return parametricCell1 is not null ? parametricCell1.CellDefinition.CellName : string.Empty;

            }

        }



        /// <summary>
        /// Collects the text of every text part in the text node children of a cell header, in
        /// child order. Non-cell elements and children of other kinds add nothing.
        /// </summary>
        public System.Collections.Generic.List<string> CellPayItemNumbers

        {

            get

            {

                var list = new System.Collections.Generic.List<string>();



                if (Element is null)

                    return list;

                var cellHeader = Element as CellHeaderElement;

                if (cellHeader is null)

                    return list;

                foreach (var child in cellHeader.GetChildren())

                {

                    var textElem = child as TextNodeElement;

                    if (textElem is null)

                        continue;

                    foreach (var txtTextPartId in textElem.GetTextPartIds(new TextQueryOptions()))

                    {

                        TextBlock txtTextPart = textElem.GetTextPart(txtTextPartId);

                        list.Add(txtTextPart.ToString());
                    }
                }

                return list;

            }

        }



        /// <summary>
        /// The first child that is a complex shape or a shape decides the result. For example,
        /// children [text, shape, complex shape] give Rectangle. ComplexShapeElement is tested
        /// first on each child.
        /// </summary>
        public BorderStyle CellBorderStyle

        {

            get

            {

                if (Element is null)

                    return BorderStyle.None;

                var cellHeader = Element as CellHeaderElement;

                if (cellHeader is null)

                    return BorderStyle.None;

                foreach (var child in cellHeader.GetChildren())

                {

                    if (child is ComplexShapeElement)

                        return BorderStyle.Oval;

                    if (child is ShapeElement)

                        return BorderStyle.Rectangle;
                }

                return BorderStyle.None;

            }

        }



        /// <summary>
        /// Returns the cell header's snap origin, or the default all-zero point when the element is
        /// missing or not a cell header.
        /// </summary>
        public Bentley.GeometryNET.DPoint3d CellSnapOrigin

        {

            get

            {

                Bentley.GeometryNET.DPoint3d origin;
                origin = default;

                if (Element is null)

                    return origin;

                var cellHeader = Element as CellHeaderElement;

                if (cellHeader is null)

                    return origin;

                cellHeader.GetSnapOrigin(out origin);

                return origin;

            }

        }



        /// <summary>
        /// Changes the ECClass of the item type definition rather than the attached instance, so it
        /// affects every item of that type. Unknown property names are ignored.
        /// </summary>
        public void SetPropertyIsReadOnly(string propertyName, bool isReadOnly)

        {

            var ecClass = GetItemType().ECClass;

            if (ecClass is null)

                return;

            IECProperty prop = ecClass[propertyName];

            if (prop is null)

                return;

            prop.IsReadOnly = isReadOnly;

        }



        /// <summary>
        /// Hides the property of the item type's ECClass in the property pane UI. A missing class
        /// or property is ignored.
        /// </summary>
        public void HideProperty(string propertyName)

        {

            var ecClass = GetItemType().ECClass;

            if (ecClass is null)

                return;

            IECProperty prop = ecClass[propertyName];

            if (prop is null)

                return;

            ECPropertyPane.HideProperty(prop);

        }



        /// <summary>
        /// False when no item is attached, rather than throwing.
        /// </summary>
        public bool PropertyDefined(string propertyName)

        {

            return AppliedItem is not null && AppliedItem.FindPropertyValue(propertyName, false, false, false) is not null;

        }

        /// <summary>
        /// Sets the priority on every item type in the library whose name equals TypeName. It then
        /// writes the library before committing the instance, and this work runs inside the
        /// OnValidObject callback.
        /// </summary>
        public void SetAttributePriority(string name, int priority)
        {
            var property = AppliedItem.GetPropertyValue(name);
            ObjectUtility.OnValidObject(property, () =>
            {
                ItemTypeLibrary itl = GetItemTypeLibarayByName();
                foreach (var itemType in itl.ItemTypes)
                {
                    if (itemType.Name == TypeName)
                        SetPropertyPriority(itemType, name, priority);
                }
                itl.Write();
                AppliedItem.WriteChanges();
            });
        }
    }

}
