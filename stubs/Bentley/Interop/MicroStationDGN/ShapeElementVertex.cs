// Stand-in for the host's COM shape vertex accessors get_Vertex/set_Vertex (Bentley.Interop.MicroStationDGN.ShapeElement),
// for 194_ORDGeotechnicalTools: the shape's vertex of that number (1 for the first) in master units of its model; a
// vertex set is written into the element at once (the first with the closing vertex, so a closed shape stays closed).
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    internal static class ShapeElementVertex
    {
        internal static Point3d get_Vertex(this ShapeElement shape, int Index)
        {
            ElementData data = ((Bentley.Host.Com.ElementObject)shape).Data;
            double uor = Uor(data);
            Bentley.GeometryNET.DPoint3d point = data.Points[Index - 1];
            return new Point3d { X = point.X / uor, Y = point.Y / uor, Z = point.Z / uor };
        }

        internal static void set_Vertex(this ShapeElement shape, int Index, ref Point3d Vertex)
        {
            ElementData data = ((Bentley.Host.Com.ElementObject)shape).Data;
            double uor = Uor(data);
            Bentley.GeometryNET.DPoint3d point = new Bentley.GeometryNET.DPoint3d(Vertex.X * uor, Vertex.Y * uor, Vertex.Z * uor);
            int last = data.Points.Count - 1;
            if (Index == 1 && last > 0 && data.Points[last].Distance(data.Points[0]) == 0)
                data.Points[last] = point;
            data.Points[Index - 1] = point;
        }

        private static double Uor(ElementData data)
        {
            return data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : data.Model.UorPerMaster;
        }
    }
}
