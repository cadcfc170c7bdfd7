// Sheet-set stand-in (stubs/AcSm): the embedded interop type behind IAcSmEnumComponent and IAcSmEnumProperty, compiled into the
// part (215, under Autodesk.AutoCAD.Interop) that names the library: the enumerators over a component's children and its property bag.
using System.Collections.Generic;
using AcSmHost;

namespace Autodesk.AutoCAD.Interop
{
    /// <summary>
    /// Plain .NET enumerators over a copy of the node's children or properties, taken when the
    /// enumerator is made, where the library's enumerators are COM objects served by AutoCAD.
    /// </summary>
    internal class ComponentEnumerator : IAcSmEnumComponent
    {
        private readonly List<SmNode> items;
        private int next;

        public ComponentEnumerator(SmNode parent) { items = new List<SmNode>(parent.Children); }

        public IAcSmComponent Next() => next < items.Count ? Wrap(items[next++]) : null;
        public void Reset() => next = 0;

        internal static IAcSmComponent Wrap(SmNode node)
        {
            switch (node?.TypeName)
            {
                case null: return null;
                case "AcSmSubset": return new AcSmSubset(node);
                case "AcSmSheetSet": return new AcSmSheetSet(node);
                default: return new AcSmSheet(node);
            }
        }
    }

    internal class PropertyEnumerator : IAcSmEnumProperty
    {
        private readonly List<KeyValuePair<string, SmProperty>> items;
        private readonly SmNode owner;
        private int next;

        public PropertyEnumerator(SmNode owner) { this.owner = owner; items = new List<KeyValuePair<string, SmProperty>>(owner.Properties); }

        public void Next(out string propName, out AcSmCustomPropertyValue ppValue)
        {
            if (next < items.Count)
            {
                var item = items[next++];
                propName = item.Key;
                ppValue = new AcSmCustomPropertyValue(item.Value, owner);
            }
            else { propName = null; ppValue = null; }
        }

        public void Reset() => next = 0;
    }
}
