// Stand-in for Autodesk.AutoCAD.DatabaseServices.XrefGraphNode: one drawing of an xref graph: its name (the block
// name of an xref), its block definition and whether it is found.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class XrefGraphNode
    {
        internal XrefGraphNode(string name, ObjectId blockTableRecordId, bool resolved)
        {
            Name = name;
            BlockTableRecordId = blockTableRecordId;
            IsResolved = resolved;
        }

        public string Name { get; }
        public ObjectId BlockTableRecordId { get; }
        public bool IsResolved { get; }
    }
}
