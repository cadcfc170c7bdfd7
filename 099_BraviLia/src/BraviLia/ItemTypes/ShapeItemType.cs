// ShapeItemType: the SignITL item type "SignShapesIT" on an element (declared nowhere in 099; written from its calls, with the
// properties SignsItemTypeLibrary gives the type).
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Element = Bentley.DgnPlatformNET.Elements.Element;

namespace BraviLia
{
    internal class ShapeItemType : BaseItemType
    {
        public const string StaticTypeName = "SignShapesIT";
        public override string TypeName => StaticTypeName;

        public ShapeItemType() { }
        public ShapeItemType(Element element) : base(element) { }
        public ShapeItemType(Bentley.Interop.MicroStationDGN.Element element) : base(element) { }

        public string LabelId { get => GetPropertyValue("LabelId"); set => SetPropertyValue("LabelId", value); }

        public void Attach(string labelId)
        {
            AttachItem();
            LabelId = labelId;
        }
    }
}
