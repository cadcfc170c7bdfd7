// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database.GetHostDwgXrefGraph: the drawing and its external
// references (block definitions attached from another file).
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        /// <summary>
        /// The stub reads only this drawing's block table, so nested external references, which
        /// AutoCAD also lists, never appear.
        /// </summary>
        public XrefGraph GetHostDwgXrefGraph(bool includeGhosts)
        {
            var nodes = new List<XrefGraphNode> { new XrefGraphNode(System.IO.Path.GetFileNameWithoutExtension(Filename ?? ""), ObjectId.Null, true) };
            if (BlockTableId.Target is BlockTable table)
            {
                foreach (ObjectId id in table)
                {
                    if (id.Target is BlockTableRecord btr && !btr.IsErased && btr.IsFromExternalReference && (includeGhosts || btr.IsResolved))
                        nodes.Add(new XrefGraphNode(btr.Name, id, btr.IsResolved));
                }
            }
            return new XrefGraph(nodes);
        }
    }
}
