// Stand-in for the host's COM solid element (Bentley.Interop.MicroStationDGN.SmartSolidElement): an element of type
// "SmartSolid" whose "solid" value describes how it was built, e.g. "subtract(slab(2,3,4),cylinder(0.5,1))", each slab
// or cylinder (radius, height)
// with its placement as "@[r11 r12 r13 tx; r21 r22 r23 ty; r31 r32 r33 tz]" when it is moved, and whose points are the
// placed corners of its slabs (of the first operand of a subtraction), in UORs once it is in a model.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class SmartSolidElementObject : ElementObject, SmartSolidElement
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        private string kind;
        private double[] size;
        private SmartSolidElementObject[] operands;
        /// <summary>The placement of a slab: a 3x4 matrix, rows of rotation and translation.</summary>
        private double[] matrix = { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0 };

        private SmartSolidElementObject() : base(new ElementData { Type = "SmartSolid", Level = HostRuntime.ActiveLevel }) { }

        internal static SmartSolidElementObject Slab(double width, double length, double height)
        {
            SmartSolidElementObject solid = new SmartSolidElementObject { kind = "slab", size = new[] { width, length, height } };
            solid.Write();
            return solid;
        }

        /// <summary>A cylinder about the Z axis, centred on the origin (its corners those of its bounding box).</summary>
        internal static SmartSolidElementObject Cylinder(double radius, double height)
        {
            SmartSolidElementObject solid = new SmartSolidElementObject { kind = "cylinder", size = new[] { 2 * radius, 2 * radius, height } };
            solid.Write();
            return solid;
        }

        internal static SmartSolidElementObject Combine(string kind, SmartSolidElementObject body1, SmartSolidElementObject body2)
        {
            SmartSolidElementObject solid = new SmartSolidElementObject { kind = kind, operands = new[] { body1.Copy(), body2.Copy() } };
            solid.Write();
            return solid;
        }

        private SmartSolidElementObject Copy()
        {
            return new SmartSolidElementObject { kind = kind, size = size, matrix = (double[])matrix.Clone(), operands = operands?.Select(o => o.Copy()).ToArray() };
        }

        public void Transform(ref Transform3d Transform3d)
        {
            Apply(new[]
            {
                Transform3d.RowX.X, Transform3d.RowX.Y, Transform3d.RowX.Z, Transform3d.TranslationX,
                Transform3d.RowY.X, Transform3d.RowY.Y, Transform3d.RowY.Z, Transform3d.TranslationY,
                Transform3d.RowZ.X, Transform3d.RowZ.Y, Transform3d.RowZ.Z, Transform3d.TranslationZ,
            });
            Write();
        }

        /// <summary>Rotates about the X, then the Y, then the Z axis through the pivot (radians).</summary>
        public void Rotate(ref Point3d Pivot, double AboutX, double AboutY, double AboutZ)
        {
            double cx = Math.Cos(AboutX), sx = Math.Sin(AboutX), cy = Math.Cos(AboutY), sy = Math.Sin(AboutY), cz = Math.Cos(AboutZ), sz = Math.Sin(AboutZ);
            double[] rotation = Multiply(Multiply(new double[] { cz, -sz, 0, 0, sz, cz, 0, 0, 0, 0, 1, 0 }, new double[] { cy, 0, sy, 0, 0, 1, 0, 0, -sy, 0, cy, 0 }),
                new double[] { 1, 0, 0, 0, 0, cx, -sx, 0, 0, sx, cx, 0 });
            Apply(new double[] { 1, 0, 0, -Pivot.X, 0, 1, 0, -Pivot.Y, 0, 0, 1, -Pivot.Z });
            Apply(rotation);
            Apply(new double[] { 1, 0, 0, Pivot.X, 0, 1, 0, Pivot.Y, 0, 0, 1, Pivot.Z });
            Write();
        }

        /// <summary>Places the solid (every slab of it) by the transform applied after its present placement.</summary>
        private void Apply(double[] transform)
        {
            if (operands != null)
                foreach (SmartSolidElementObject operand in operands)
                    operand.Apply(transform);
            else
                matrix = Multiply(transform, matrix);
        }

        private static double[] Multiply(double[] a, double[] b)
        {
            double[] r = new double[12];
            for (int i = 0; i < 3; i++)
            {
                for (int j = 0; j < 3; j++)
                    r[i * 4 + j] = a[i * 4] * b[j] + a[i * 4 + 1] * b[4 + j] + a[i * 4 + 2] * b[8 + j];
                r[i * 4 + 3] = a[i * 4] * b[3] + a[i * 4 + 1] * b[7] + a[i * 4 + 2] * b[11] + a[i * 4 + 3];
            }
            return r;
        }

        private string Describe()
        {
            if (operands != null)
                return kind + "(" + operands[0].Describe() + "," + operands[1].Describe() + ")";
            string text = kind == "cylinder" ? "cylinder(" + Round(size[0] / 2) + "," + Round(size[2]) + ")" : "slab(" + string.Join(",", size.Select(v => Round(v))) + ")";
            bool moved = !matrix.SequenceEqual(new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0 });
            return moved ? text + "@[" + string.Join("; ", Enumerable.Range(0, 3).Select(i => string.Join(" ", matrix.Skip(i * 4).Take(4).Select(Round)))) + "]" : text;
        }

        private static string Round(double value)
        {
            return Math.Round(value, 6).ToString("0.######", Inv);
        }

        /// <summary>The placed corners of the solid's slabs (of the body a subtraction keeps).</summary>
        internal IEnumerable<DPoint3d> Corners()
        {
            if (operands != null)
                return kind == "subtract" ? operands[0].Corners() : operands.SelectMany(o => o.Corners());
            List<DPoint3d> corners = new List<DPoint3d>();
            foreach (double x in new[] { -size[0] / 2, size[0] / 2 })
                foreach (double y in new[] { -size[1] / 2, size[1] / 2 })
                    foreach (double z in new[] { -size[2] / 2, size[2] / 2 })
                        corners.Add(new DPoint3d(matrix[0] * x + matrix[1] * y + matrix[2] * z + matrix[3],
                            matrix[4] * x + matrix[5] * y + matrix[6] * z + matrix[7], matrix[8] * x + matrix[9] * y + matrix[10] * z + matrix[11]));
            return corners;
        }

        /// <summary>Writes the description and corners into the element (corners in UORs of its model, if any).</summary>
        private void Write()
        {
            double uor = Data.Model == null ? 1 : Data.Model.UorPerMaster;
            Data.Values["solid"] = Describe();
            Pending["solid"] = Data.Values["solid"];
            Data.Points.Clear();
            Data.Points.AddRange(Corners().Select(p => new DPoint3d(p.X * uor, p.Y * uor, p.Z * uor)));
        }

        /// <summary>Called as the element is added to a model: its corners are written in that model's UORs.</summary>
        internal override void AddedToModel()
        {
            Write();
        }
    }
}
