/*
 * Defines the PMTLabel item type. It lives in the same library as the pay item types, and its
 * eight properties record a pavement marking's pay item data on a DGN element. CreateItemType
 * defines the type and its properties in the active file, and the Program constructor calls it at
 * load. Attach copies a PavementMarking onto an element, and Query scans the active model for
 * elements that carry the type.
 */
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.MstnPlatformNET;

namespace PavementMarkingTool
{
    internal class LabelItemType : BaseItemType
    {
        public LabelItemType()
        {
        }

        public LabelItemType(Element element) : base(element)
        {
        }

        /// <summary>
        /// Converts the interop element to its DgnPlatformNET form through Common.ElementUtility
        /// before passing it to the base.
        /// </summary>
        public LabelItemType(Bentley.Interop.MicroStationDGN.Element element) : base(Common.ElementUtility.GetElement(element))
        {
        }

        public override string LibraryName => PayItemItemTypes.LibraryName;
        public override string TypeName => "PMTLabel";

        /// <summary>
        /// Each accessor reads or writes the item-type property with the same name, so every name
        /// here must match one added in CreateItemType.
        /// </summary>
        public string Id
        {
            get { return GetStringPropertyValue("Id"); }
            set { SetStringPropertyValue("Id", value); }
        }        

        public string Description
        {
            get { return GetStringPropertyValue("Description"); }
            set { SetStringPropertyValue("Description", value); }
        }

        public string Color
        {
            get { return GetStringPropertyValue("Color"); }
            set { SetStringPropertyValue("Color", value); }
        }

        public string Width
        {
            get { return GetStringPropertyValue("Width"); }
            set { SetStringPropertyValue("Width", value); }
        }

        public string Style
        {
            get { return GetStringPropertyValue("Style"); }
            set { SetStringPropertyValue("Style", value); }
        }

        /// <summary>
        /// Receives the Id of the PavementMarking in Attach, while Id above receives the panel
        /// element id.
        /// </summary>
        public string PayItemId
        {
            get { return GetStringPropertyValue("PayItemId"); }
            set { SetStringPropertyValue("PayItemId", value); }
        }

        /// <summary>
        /// Attach copies both lengths from the marking, where they were taken from the digits in
        /// the pay item's layer name.
        /// </summary>
        public double SkipLength
        {
            get { return GetDoublePropertyValue("SkipLength"); }
            set { SetDoublePropertyValue("SkipLength", value); }
        }

        public double StripeLength
        {
            get { return GetDoublePropertyValue("StripeLength"); }
            set { SetDoublePropertyValue("StripeLength", value); }
        }        

        /// <summary>
        /// The base Attach runs before any property is written, and then all eight properties are
        /// copied in one pass. If the marking was built from a pay item, Description is the
        /// shortened text made by PavementMarking.ParseDescription.
        /// </summary>
        public void Attach(string panelElementId, PavementMarking pavementMarking)
        {
            //attach without properties
            Attach();            

            Id = panelElementId;
            Description = pavementMarking.Description;
            SkipLength = pavementMarking.SkipLength;
            StripeLength = pavementMarking.StripeLength;
            Color = pavementMarking.Color;
            Width = pavementMarking.Width;
            Style = pavementMarking.Style;
            PayItemId = pavementMarking.Id;
        }

        /// <summary>
        /// Wraps every element of the active model and keeps those the base reports as valid.
        /// Returns an empty list when nothing matches, and walks the whole model on each call.
        /// </summary>
        public static List<LabelItemType> Query()
        {
            List<LabelItemType> back = new List<LabelItemType>();

            DgnModel model = Session.Instance.GetActiveDgnModel();
            foreach (Element ele in model.GetElements())
            {
                var marker = new LabelItemType(ele);
                if (marker.IsValid)
                {
                    back.Add(marker);
                }
            }

            return back;
        }

        public override void SetPropertiesIsReadOnly(bool isReadOnly)
        {
        }

        public override void HideProperties()
        {
        }

        public override void CreateItemType()
        {
            ItemTypeLibrary itl = null;
            // Looks the library up in the active file and creates it there if it is absent. If
            // neither works, nothing is defined.
            using (itl = ItemTypeLibrary.FindByName(LibraryName, Session.Instance.GetActiveDgnFile()))
            {
                if (null == itl)
                    itl = ItemTypeLibrary.Create(LibraryName, Session.Instance.GetActiveDgnFile());
                if (null == itl)
                    return;

                ItemType it = itl.GetItemTypeByName(TypeName);
                // If PMTLabel already exists in the file the method stops here. Properties added
                // to the list below therefore only reach files where the type is newly created.
                if (null != it)
                {
                    return;
                }

                it = itl.AddItemType(TypeName);
                if (null == it)
                    return;
                
                //Make a "write" call so that the itemtype is now fully defined in the file.  If this call is not made, then an empty itemtype will exist, which can be valid for your scenario
                itl.Write();

                // ADD PROPERTIES
                AddStringProperty(it, "Id", "", "");
                AddStringProperty(it, "Description", "", "");
                AddStringProperty(it, "Color", "", "");
                AddStringProperty(it, "Width", "", "");
                AddStringProperty(it, "Style", "", "");
                AddStringProperty(it, "PayItemId", "", "");
                AddDoubleProperty(it, "SkipLength", 0);
                AddDoubleProperty(it, "StripeLength", 0);

                //Write again in order to update with the new properties...
                itl.Write();
            }
        }
    }
}
