// Stand-in for the host's COM line element under the interop's older namespace (MicroStationDGN.LineElement): its end
// points and where it crosses another element.
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;
using Old = global::MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class LineElementObject
    {
        Old.Point3d Old.LineElement.StartPoint
        {
            get { return get_Vertex(0); }
        }

        Old.Point3d Old.LineElement.EndPoint
        {
            get { return get_Vertex(VerticesCount - 1); }
        }

        /// <summary>
        /// The points (master units) where this line's segments cross the intersector's segments, in plan (the stand-in's
        /// views all look at the plan, so the projection is not used), in the order of the intersector's segments; a cell
        /// is crossed through its components. None: an empty list.
        /// </summary>
        Old.Point3d[] Old.LineElement.GetIntersectionPointsOnIntersector(Old.Element Intersector, Old.Matrix3d Projection)
        {
            List<ElementData> targets = new List<ElementData>();
            if (Intersector is CellElementObject)
            {
                Old.ElementEnumerator components = ((Old.CellElement)Intersector).Drop();
                while (components.MoveNext())
                    targets.Add(((ElementObject)components.Current).Data);
            }
            else
                targets.Add(((ElementObject)Intersector).Data);
            double uor = Data.Model == null ? HostRuntime.ActiveModel.UorPerMaster : Data.Model.UorPerMaster;
            List<Old.Point3d> found = new List<Old.Point3d>();
            foreach (ElementData target in targets)
                for (int j = 0; j + 1 < target.Points.Count; j++)
                    for (int i = 0; i + 1 < Data.Points.Count; i++)
                    {
                        Bentley.GeometryNET.DPoint3d a = Data.Points[i], b = Data.Points[i + 1], c = target.Points[j], d = target.Points[j + 1];
                        double den = (b.X - a.X) * (d.Y - c.Y) - (b.Y - a.Y) * (d.X - c.X);
                        if (den == 0)
                            continue;
                        double s = ((c.X - a.X) * (d.Y - c.Y) - (c.Y - a.Y) * (d.X - c.X)) / den;
                        double t = ((c.X - a.X) * (b.Y - a.Y) - (c.Y - a.Y) * (b.X - a.X)) / den;
                        if (s < 0 || s > 1 || t < 0 || t > 1)
                            continue;
                        found.Add(new Old.Point3d { X = (c.X + t * (d.X - c.X)) / uor, Y = (c.Y + t * (d.Y - c.Y)) / uor, Z = (c.Z + t * (d.Z - c.Z)) / uor });
                    }
            return found.ToArray();
        }
    }
}
