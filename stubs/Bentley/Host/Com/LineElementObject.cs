// Stand-in for the host's COM line element object: a two-point line of the stand-in.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class LineElementObject : ElementObject, LineElement, global::MicroStationDGN.LineElement
    {
        internal LineElementObject(ElementData data) : base(data) { }

        public int VerticesCount
        {
            get { return Data.Points.Count; }
        }

        public Point3d get_Vertex(int index)
        {
            return GetVertices()[index];
        }

        public void InsertVertex(int index, ref Point3d vertex)
        {
            double uor = Data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : Data.Model.UorPerMaster;
            Data.Points.Insert(index, new Bentley.GeometryNET.DPoint3d(vertex.X * uor, vertex.Y * uor, vertex.Z * uor));
        }

        public Point3d[] GetVertices()
        {
            double uor = Data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : Data.Model.UorPerMaster;
            return System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(Data.Points, p => new Point3d { X = p.X / uor, Y = p.Y / uor, Z = p.Z / uor }));
        }
    }
}
