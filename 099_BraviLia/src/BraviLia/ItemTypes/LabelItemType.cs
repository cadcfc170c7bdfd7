// LabelItemType: the SignITL item type "SignLabelIT" on an element (declared nowhere in 099; written from its calls, with the
// properties SignsItemTypeLibrary gives the type).
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Element = Bentley.DgnPlatformNET.Elements.Element;

namespace BraviLia
{
    internal class LabelItemType : BaseItemType
    {
        public const string StaticTypeName = "SignLabelIT";
        public override string TypeName => StaticTypeName;

        public LabelItemType() { }
        public LabelItemType(Element element) : base(element) { }
        public LabelItemType(Bentley.Interop.MicroStationDGN.Element element) : base(element) { }

        public string Id { get => GetPropertyValue("Id"); set => SetPropertyValue("Id", value); }
        public string Type { get => GetPropertyValue("Type"); set => SetPropertyValue("Type", value); }
        public string HasShape { get => GetPropertyValue("HasShape"); set => SetPropertyValue("HasShape", value); }

        /// <summary>The labelled element's id (the Id property).</summary>
        public ElementId IdAsElementId
        {
            get
            {
                long id;
                long.TryParse(Id, out id);
                return new ElementId(ref id);
            }
        }

        public bool IsPostLabel => Type == "POST";
        public bool IsPanelLabel => Type == "PANEL";

        /// <summary>The border a label of this kind gets: a box for a post's, an oval for a panel's (as LabelShapes draws them).</summary>
        public BorderStyle BorderStyle => IsPostLabel ? BorderStyle.Rectangle : BorderStyle.Oval;

        public void Attach(string id, string hasShape, string type)
        {
            AttachItem();
            Id = id;
            HasShape = hasShape;
            Type = type;
        }

        /// <summary>The labels of the active model.</summary>
        public static List<LabelItemType> Query() => QueryModel(e => new LabelItemType(e));
    }
}
