// PanelItemType: the SignITL item type "SignPanelIT" on an element (declared nowhere in 099; written from its calls, with the
// properties SignsItemTypeLibrary gives the type).
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Element = Bentley.DgnPlatformNET.Elements.Element;

namespace BraviLia
{
    /// <summary>
    /// Wraps the panel item type on a sign panel element as text properties: pay item data, the
    /// panel's own description, its place in the assembly (Row, Column, Location) and its rotation.
    /// Every getter returns an empty string when the element lacks the item or the property, and
    /// every setter is ignored then. FieldSetters fills a panel from these values, and Attach tags
    /// a placed panel with its assembly's name.
    /// </summary>
    internal class PanelItemType : BaseItemType
    {
        public const string StaticTypeName = "SignPanelIT";
        public override string TypeName => StaticTypeName;

        public PanelItemType() { }
        public PanelItemType(Element element) : base(element) { }
        public PanelItemType(Bentley.Interop.MicroStationDGN.Element element) : base(element) { }

        public string PayItemNumber { get => GetPropertyValue("PayItemNumber"); set => SetPropertyValue("PayItemNumber", value); }
        public string PayItemDescription { get => GetPropertyValue("PayItemDescription"); set => SetPropertyValue("PayItemDescription", value); }
        public string UnitOfMeasure { get => GetPropertyValue("UnitOfMeasure"); set => SetPropertyValue("UnitOfMeasure", value); }
        public string DesignNotes { get => GetPropertyValue("DesignNotes"); set => SetPropertyValue("DesignNotes", value); }
        public string ConstructionRemarks { get => GetPropertyValue("ConstructionRemarks"); set => SetPropertyValue("ConstructionRemarks", value); }
        public string AssemblyName { get => GetPropertyValue("AssemblyName"); set => SetPropertyValue("AssemblyName", value); }
        public string panelApplication { get => GetPropertyValue("panelApplication"); set => SetPropertyValue("panelApplication", value); }
        public string PanelClass { get => GetPropertyValue("PanelClass"); set => SetPropertyValue("PanelClass", value); }
        public string PanelName { get => GetPropertyValue("PanelName"); set => SetPropertyValue("PanelName", value); }
        public string PanelDescription { get => GetPropertyValue("PanelDescription"); set => SetPropertyValue("PanelDescription", value); }
        public string PanelSize { get => GetPropertyValue("PanelSize"); set => SetPropertyValue("PanelSize", value); }
        public string State { get => GetPropertyValue("State"); set => SetPropertyValue("State", value); }
        /// <summary>
        /// Kept as text, not as a bool. FieldSetters treats any value but "false" (in any case) as
        /// the front, so an empty value also counts as the front.
        /// </summary>
        public string Front { get => GetPropertyValue("Front"); set => SetPropertyValue("Front", value); }
        /// <summary>
        /// Row and Column are text as well. FieldSetters parses them with int.TryParse and keeps
        /// the panel's own number when the text is empty or not a whole number.
        /// </summary>
        public string Row { get => GetPropertyValue("Row"); set => SetPropertyValue("Row", value); }
        public string Column { get => GetPropertyValue("Column"); set => SetPropertyValue("Column", value); }
        public string PanelArea { get => GetPropertyValue("PanelArea"); set => SetPropertyValue("PanelArea", value); }
        public string Location { get => GetPropertyValue("Location"); set => SetPropertyValue("Location", value); }

        /// <summary>
        /// The only numeric property here. It is stored as text and converted at each access.
        /// </summary>
        public double PanelRotation
        {
            // Missing or unparsable text reads as 0.0, so an untagged panel counts as unrotated.
            get { double r; return double.TryParse(GetPropertyValue("PanelRotation"), out r) ? r : 0.0; }
            // The value is written in the invariant culture, so 1.5 is stored as "1.5" whatever
            // the machine's decimal separator is.
            set => SetPropertyValue("PanelRotation", value.ToString(System.Globalization.CultureInfo.InvariantCulture));
        }

        /// <summary>Applies the panel item type to the element (PlacementGuide tags each panel of a placed assembly so).</summary>
        public void Attach(string assemblyName)
        {
            // AttachItem must run first: until an item is applied, setting AssemblyName writes
            // nothing. If the library is missing, AttachItem creates it before applying the item.
            AttachItem();
            AssemblyName = assemblyName;
        }

        /// <summary>Whether a label of the active model labels this panel.</summary>
        public bool HasLabel() => LabelItemType.Query().Exists(l => l.IsPanelLabel && l.Id == ElementId.ToString());
    }
}
