// Sheet-set stand-in (stubs/AcSm): the embedded interop type classes' common part, compiled into the part (215, under Autodesk.AutoCAD.Interop) that names the library:
// the component of the sheet-set engine (AcSmHost.SmNode) a sheet set, subset or sheet object stands for.
using AcSmHost;

namespace Autodesk.AutoCAD.Interop
{
    public abstract class AcSmComponentNode
    {
        internal SmNode Node;

        internal AcSmComponentNode(SmNode node) { Node = node; }

        internal void Changing() => Node.Database?.CheckLocked();

        public string GetTypeName() => Node.TypeName;
        public string GetName() => Node.Name;
        public void SetName(string name) { Changing(); Node.Name = name ?? ""; }
        public string GetDesc() => Node.Desc;
        public void SetDesc(string desc) { Changing(); Node.Desc = desc ?? ""; }
        public AcSmCustomPropertyBag GetCustomPropertyBag() => new AcSmCustomPropertyBag(Node);
        public AcSmDatabase GetDatabase() => Node.Database == null ? null : new AcSmDatabase(Node.Database);

        public override bool Equals(object obj) => obj is AcSmComponentNode other && other.Node == Node;
        public override int GetHashCode() => Node.GetHashCode();
    }
}
