// AssemblyItemType: the SignITL item type "SignAssemblyIT" on an element (declared nowhere in 099; written from its calls, with the
// properties SignsItemTypeLibrary gives the type).
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Element = Bentley.DgnPlatformNET.Elements.Element;

namespace BraviLia
{
    internal class AssemblyItemType : BaseItemType
    {
        public const string StaticTypeName = "SignAssemblyIT";
        public override string TypeName => StaticTypeName;

        public AssemblyItemType() { }
        public AssemblyItemType(Element element) : base(element) { }
        public AssemblyItemType(Bentley.Interop.MicroStationDGN.Element element) : base(element) { }

        public string Name { get => GetPropertyValue("Name"); set => SetPropertyValue("Name", value); }
        public string Justify { get => GetPropertyValue("Justify"); set => SetPropertyValue("Justify", value); }
        public string Structure { get => GetPropertyValue("Structure"); set => SetPropertyValue("Structure", value); }
        public string AssemblyArea { get => GetPropertyValue("AssemblyArea"); set => SetPropertyValue("AssemblyArea", value); }
        public string Alignment { get => GetPropertyValue("Alignment"); set => SetPropertyValue("Alignment", value); }

        /// <summary>The name the assembly list shows: the assembly's name.</summary>
        public string DisplayName => Name;

        public void Attach(string alignmentName)
        {
            AttachItem();
            Alignment = alignmentName;
        }
    }
}
