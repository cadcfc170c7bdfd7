// Stand-in for the host's COM cell element under the interop's older namespace (MicroStationDGN.CellElement): its name,
// its rotation about a pivot, and its components dropped as placed.
using Bentley.Interop.MicroStationDGN;
using Old = global::MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class CellElementObject
    {
        /// <summary>The name of the library cell it was placed from.</summary>
        string Old.CellElement.Name
        {
            get { string name; return Data.Values.TryGetValue("name", out name) ? name : string.Empty; }
        }

        private double Uor
        {
            get { return Data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : Data.Model.UorPerMaster; }
        }

        /// <summary>
        /// Turns the cell about the pivot (master units) by the angles (radians) about X, then Y, then Z; its range turns
        /// with it, and its angle in plan follows its X direction.
        /// </summary>
        void Old.CellElement.Rotate(ref Old.Point3d Pivot, double AboutX, double AboutY, double AboutZ)
        {
            double uor = Uor, px = Pivot.X * uor, py = Pivot.Y * uor, pz = Pivot.Z * uor;
            System.Func<Bentley.GeometryNET.DPoint3d, Bentley.GeometryNET.DPoint3d> turn = p =>
            {
                double x = p.X - px, y = p.Y - py, z = p.Z - pz, t;
                t = y * System.Math.Cos(AboutX) - z * System.Math.Sin(AboutX); z = y * System.Math.Sin(AboutX) + z * System.Math.Cos(AboutX); y = t;
                t = x * System.Math.Cos(AboutY) + z * System.Math.Sin(AboutY); z = -x * System.Math.Sin(AboutY) + z * System.Math.Cos(AboutY); x = t;
                t = x * System.Math.Cos(AboutZ) - y * System.Math.Sin(AboutZ); y = x * System.Math.Sin(AboutZ) + y * System.Math.Cos(AboutZ); x = t;
                return new Bentley.GeometryNET.DPoint3d(px + x, py + y, pz + z);
            };
            string range;
            if (Data.Values.TryGetValue("range", out range))
            {
                double[] r = System.Array.ConvertAll(range.Split(','), v => double.Parse(v, System.Globalization.CultureInfo.InvariantCulture));
                Bentley.GeometryNET.DPoint3d a = turn(new Bentley.GeometryNET.DPoint3d(r[0], r[1], 0)), b = turn(new Bentley.GeometryNET.DPoint3d(r[2], r[3], 0));
                Data.Values["range"] = string.Join(",", System.Array.ConvertAll(new[] { System.Math.Min(a.X, b.X), System.Math.Min(a.Y, b.Y), System.Math.Max(a.X, b.X), System.Math.Max(a.Y, b.Y) },
                    v => v.ToString("R", System.Globalization.CultureInfo.InvariantCulture)));
            }
            MapPoints(turn);
            Bentley.GeometryNET.DPoint3d origin = turn(new Bentley.GeometryNET.DPoint3d(px, py, pz)), xAxis = turn(new Bentley.GeometryNET.DPoint3d(px + 1, py, pz));
            Set("angle", Data.Number("angle") + System.Math.Atan2(xAxis.Y - origin.Y, xAxis.X - origin.X) * 180 / System.Math.PI);
        }

        /// <summary>The cell's components as placed: moved to its origin, scaled and turned in plan as the cell is.</summary>
        Old.ElementEnumerator Old.CellElement.Drop()
        {
            double uor = Uor, scale = Data.Values.ContainsKey("scale") ? Data.Number("scale") : 1, a = Data.Number("angle") * System.Math.PI / 180;
            Bentley.GeometryNET.DPoint3d o = Data.Points[0];
            System.Collections.Generic.List<_Element> dropped = new System.Collections.Generic.List<_Element>();
            foreach (_Element component in Components)
            {
                ElementData data = ((ElementObject)component).Data, copy = new ElementData { Type = data.Type, Level = data.Level };
                foreach (var value in data.Values)
                    copy.Values[value.Key] = value.Value;
                foreach (Bentley.GeometryNET.DPoint3d p in data.Points)
                    copy.Points.Add(new Bentley.GeometryNET.DPoint3d(o.X + scale * (p.X * System.Math.Cos(a) - p.Y * System.Math.Sin(a)),
                        o.Y + scale * (p.X * System.Math.Sin(a) + p.Y * System.Math.Cos(a)), o.Z + scale * p.Z));
                dropped.Add(From(copy));
            }
            return new ElementEnumerator(dropped);
        }

        /// <summary>Steps to the next component (the stand-in's cells hold one level of components: depth 1).</summary>
        bool Old.CellElement.MoveToNextElement(bool EnterComplexElements, ref int Depth)
        {
            Depth = 1;
            return MoveToNextElement(EnterComplexElements);
        }
    }
}
