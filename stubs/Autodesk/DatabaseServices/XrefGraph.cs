// Stand-in for Autodesk.AutoCAD.DatabaseServices.XrefGraph: the drawing (node 0, the host drawing) and the external
// references its block table defines (Database.GetHostDwgXrefGraph).
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class XrefGraph
    {
        private readonly List<XrefGraphNode> nodes;

        internal XrefGraph(List<XrefGraphNode> nodes) { this.nodes = nodes; }

        public int NumNodes => nodes.Count;
        public XrefGraphNode GetXrefNode(int index) => nodes[index];
        public XrefGraphNode HostDrawing => nodes[0];
    }
}
