// ConnectorItemType: the SignITL item type "SignConnectorIT" on an element (declared nowhere in 099; written from its calls, with the
// properties SignsItemTypeLibrary gives the type).
using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Element = Bentley.DgnPlatformNET.Elements.Element;

namespace BraviLia
{
    /// <summary>
    /// Wraps the connector item type on an element as three string properties: the assembly's name
    /// and the ids of the two elements it joins. Reads and writes go through the base class's
    /// applied item, so on an element without the item they read as empty and writes do nothing.
    /// </summary>
    internal class ConnectorItemType : BaseItemType
    {
        public const string StaticTypeName = "SignConnectorIT";
        public override string TypeName => StaticTypeName;

        public ConnectorItemType() { }
        public ConnectorItemType(Element element) : base(element) { }
        public ConnectorItemType(Bentley.Interop.MicroStationDGN.Element element) : base(element) { }

        public string AssemblyName { get => GetPropertyValue("AssemblyName"); set => SetPropertyValue("AssemblyName", value); }
        public string SourceItemId { get => GetPropertyValue("SourceItemId"); set => SetPropertyValue("SourceItemId", value); }
        public string TargetItemId { get => GetPropertyValue("TargetItemId"); set => SetPropertyValue("TargetItemId", value); }

        /// <summary>
        /// The item is applied first because each setter writes only when an applied item exists.
        /// If applying fails, the three values are silently dropped. Each setter writes its change
        /// on its own, so all three are written one after another.
        /// </summary>
        public void Attach(string assemblyName, string sourceItemId, string targetItemId)
        {
            AttachItem();
            AssemblyName = assemblyName;
            SourceItemId = sourceItemId;
            TargetItemId = targetItemId;
        }
    }
}
