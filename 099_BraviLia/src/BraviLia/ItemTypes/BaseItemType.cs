// The sign item types' common base (declared nowhere in 099; ElementUtility names it): an element of the active file
// and the item of one of the SignITL library's item types applied to it (SignsItemTypeLibrary creates the library).
// Written from 099's calls, after 216's BaseItemType (the same wrapper for the signal add-in's library).
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;
using Element = Bentley.DgnPlatformNET.Elements.Element;
using Bentley.ECObjects.Schema;

namespace BraviLia
{
    internal abstract class BaseItemType
    {
        private readonly Element element;
        private IDgnECInstance appliedItem;

        public string LibraryName => SignsItemTypeLibrary.LibraryName;
        public abstract string TypeName { get; }

        protected BaseItemType() { }

        protected BaseItemType(Element element)
        {
            this.element = element;
            appliedItem = element == null ? null : ItemTypeUtility.GetCustomItemFromElement(element, LibraryName, TypeName);
        }

        /// <summary>The interop element, found in the active model by its 64-bit id.</summary>
        protected BaseItemType(Bentley.Interop.MicroStationDGN.Element element)
            : this(element == null ? null : ElementUtility.FindElementById(element.ID64))
        {
        }

        /// <summary>True when the element holds an item of this type.</summary>
        public bool IsValid => appliedItem != null;

        public Element Element => element;

        public ElementId ElementId => element.ElementId;

        /// <summary>Applies the item type to the element (the library is created when the file lacks it).</summary>
        protected void AttachItem()
        {
            ItemType itemType = GetItemType();
            if (itemType == null)
            {
                SignsItemTypeLibrary.Create();
                itemType = GetItemType();
            }
            appliedItem = new CustomItemHost(element, false).ApplyCustomItem(itemType);
            if (appliedItem != null)
            {
                appliedItem.ScheduleChanges(element);
                element.ReplaceInModel(element);
            }
        }

        protected ItemType GetItemType() =>
            ItemTypeLibrary.FindByName(LibraryName, Session.Instance.GetActiveDgnFile())?.GetItemTypeByName(TypeName);

        /// <summary>The property's text; empty when the item or the property is missing.</summary>
        protected string GetPropertyValue(string name)
        {
            if (appliedItem == null) return string.Empty;
            var value = appliedItem.FindPropertyValue(name, false, false, false);
            return value == null || value.IsNull ? string.Empty : value.StringValue ?? string.Empty;
        }

        protected void SetPropertyValue(string name, string value)
        {
            if (appliedItem == null) return;
            var property = appliedItem.FindPropertyValue(name, false, false, false);
            if (property == null) return;
            property.StringValue = value;
            appliedItem.WriteChanges();
        }

        /// <summary>Marks every property of the item type read-only (or editable) on its class.</summary>
        public void SetPropertiesIsReadOnly(bool isReadOnly)
        {
            var ecClass = GetItemType()?.ECClass;
            if (ecClass == null) return;
            foreach (var property in ecClass.Properties(false))
                property.IsReadOnly = isReadOnly;
        }

        public void DeleteFromModel()
        {
            element.DeleteFromModel();
            appliedItem = null;
        }

        /// <summary>The cell's name (a cell header's); empty for other elements.</summary>
        public virtual string CellName => (element as CellHeaderElement)?.CellName ?? string.Empty;

        /// <summary>The text of every text node directly under the cell, in child order.</summary>
        public List<string> CellPayItemNumbers
        {
            get
            {
                var list = new List<string>();
                var cellHeader = element as CellHeaderElement;
                if (cellHeader == null) return list;
                foreach (var child in cellHeader.GetChildren())
                {
                    var textNode = child as TextNodeElement;
                    if (textNode == null) continue;
                    foreach (var partId in textNode.GetTextPartIds(new TextQueryOptions()))
                        list.Add(textNode.GetTextPart(partId).ToString());
                }
                return list;
            }
        }

        /// <summary>The border the cell draws: the first complex shape child is an oval, the first shape a box.</summary>
        public BorderStyle CellBorderStyle
        {
            get
            {
                var cellHeader = element as CellHeaderElement;
                if (cellHeader == null) return BorderStyle.None;
                foreach (var child in cellHeader.GetChildren())
                {
                    if (child is ComplexShapeElement) return BorderStyle.Oval;
                    if (child is ShapeElement) return BorderStyle.Rectangle;
                }
                return BorderStyle.None;
            }
        }

        public Bentley.GeometryNET.DPoint3d CellSnapOrigin
        {
            get
            {
                Bentley.GeometryNET.DPoint3d origin = default;
                (element as CellHeaderElement)?.GetSnapOrigin(out origin);
                return origin;
            }
        }

        /// <summary>The wrappers of every element of the active model holding an item of this type.</summary>
        protected static List<T> QueryModel<T>(System.Func<Element, T> wrap) where T : BaseItemType
        {
            var list = new List<T>();
            foreach (Element e in Session.Instance.GetActiveDgnModel().GetGraphicElements())
            {
                T item = wrap(e);
                if (item.IsValid) list.Add(item);
            }
            return list;
        }
    }
}
