// Stand-in for the host's COM cell element (Bentley.Interop.MicroStationDGN.CellElement): a placed cell (Cells). Its
// components are the elements of the library cell it was placed from (the stand-in keeps no components on a placed
// cell, so a component replaced through this object lives as long as the object).
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed partial class CellElementObject : ElementObject, CellElement, global::MicroStationDGN.CellElement
    {
        internal CellElementObject(ElementData data) : base(data) { }

        private System.Collections.Generic.List<_Element> components;
        private int current = -1;

        /// <summary>The components of cells made from elements (the application's CreateCellElement1), by the cell's data.</summary>
        internal static readonly System.Runtime.CompilerServices.ConditionalWeakTable<ElementData, System.Collections.Generic.List<_Element>> Made =
            new System.Runtime.CompilerServices.ConditionalWeakTable<ElementData, System.Collections.Generic.List<_Element>>();

        private System.Collections.Generic.List<_Element> Components
        {
            get
            {
                if (components == null && Made.TryGetValue(Data, out components))
                    return components;
                if (components == null)
                {
                    string name;
                    ModelData cell = Data.Values.TryGetValue("name", out name) ? Cells.Find(name) : null;
                    components = new System.Collections.Generic.List<_Element>();
                    if (cell != null)
                        foreach (ElementData element in cell.Elements)
                        {
                            ElementData copy = new ElementData { Type = element.Type, Level = element.Level };
                            copy.Points.AddRange(element.Points);
                            foreach (var value in element.Values)
                                copy.Values[value.Key] = value.Value;
                            components.Add(From(copy));
                        }
                }
                return components;
            }
        }

        /// <summary>
        /// Moves the cell's origin (and its recorded range) by the transform (master units) and scales and turns it by the
        /// transform's matrix; a cell in a model holds them for Rewrite.
        /// </summary>
        public void Transform(ref Transform3d Transform3d)
        {
            Transform3d t = Transform3d;
            double uor = Data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : Data.Model.UorPerMaster;
            // A cell in a model keeps its place there until Rewrite: the object's points are held.
            if (Data.Model != null && HeldPoints == null)
                HeldPoints = new System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d>(Data.Points);
            System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d> points = Data.Model != null ? HeldPoints : Data.Points;
            for (int i = 0; i < points.Count; i++)
            {
                double x = points[i].X / uor, y = points[i].Y / uor, z = points[i].Z / uor;
                points[i] = new Bentley.GeometryNET.DPoint3d(
                    (t.RowX.X * x + t.RowX.Y * y + t.RowX.Z * z + t.TranslationX) * uor,
                    (t.RowY.X * x + t.RowY.Y * y + t.RowY.Z * z + t.TranslationY) * uor,
                    (t.RowZ.X * x + t.RowZ.Y * y + t.RowZ.Z * z + t.TranslationZ) * uor);
            }
            double scale = System.Math.Sqrt(t.RowX.X * t.RowX.X + t.RowY.X * t.RowY.X);
            double angle = System.Math.Atan2(t.RowY.X, t.RowX.X) * 180 / System.Math.PI;
            string range = TransformedRange(Data.Model != null && Pending.ContainsKey("range") ? Pending["range"] : (Data.Values.ContainsKey("range") ? Data.Values["range"] : null), t, uor);
            if (Data.Model != null)
            {
                Pending["scale"] = ((Pending.ContainsKey("scale") ? Held("scale") : Scale.X) * scale).ToString("R", System.Globalization.CultureInfo.InvariantCulture);
                Pending["angle"] = (Held("angle") + angle).ToString("R", System.Globalization.CultureInfo.InvariantCulture);
                if (range != null)
                    Pending["range"] = range;
                return;
            }
            Set("scale", Scale.X * scale);
            Set("angle", Data.Number("angle") + angle);
            if (range != null)
                Set("range", range);
        }

        /// <summary>The cell's recorded range (UORs) moved by the transform: the box of its turned corners.</summary>
        private static string TransformedRange(string range, Transform3d t, double uor)
        {
            if (range == null)
                return null;
            double[] r = System.Array.ConvertAll(range.Split(','), v => double.Parse(v, System.Globalization.CultureInfo.InvariantCulture) / uor);
            double[] xs = new double[4], ys = new double[4];
            double[][] corners = { new[] { r[0], r[1] }, new[] { r[2], r[1] }, new[] { r[2], r[3] }, new[] { r[0], r[3] } };
            for (int i = 0; i < 4; i++)
            {
                xs[i] = (t.RowX.X * corners[i][0] + t.RowX.Y * corners[i][1] + t.TranslationX) * uor;
                ys[i] = (t.RowY.X * corners[i][0] + t.RowY.Y * corners[i][1] + t.TranslationY) * uor;
            }
            return string.Join(",", System.Array.ConvertAll(new[] { System.Linq.Enumerable.Min(xs), System.Linq.Enumerable.Min(ys), System.Linq.Enumerable.Max(xs), System.Linq.Enumerable.Max(ys) },
                v => v.ToString("R", System.Globalization.CultureInfo.InvariantCulture)));
        }

        public ElementEnumerator GetSubElements()
        {
            return new ElementEnumerator(new System.Collections.Generic.List<_Element>(Components));
        }

        public bool MoveToNextElement(bool EnterComplexElements = false)
        {
            return ++current < Components.Count;
        }

        /// <summary>Starts the component enumeration of MoveToNextElement over.</summary>
        internal void ResetEnumeration()
        {
            current = -1;
        }

        public _Element CopyCurrentElement()
        {
            return Components[current];
        }

        public void ReplaceCurrentElement(_Element NewElement)
        {
            Components[current] = NewElement;
        }

        /// <summary>The cell's origin in master units.</summary>
        public Point3d Origin
        {
            get
            {
                double uor = Data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : Data.Model.UorPerMaster;
                return new Point3d { X = Data.Points[0].X / uor, Y = Data.Points[0].Y / uor, Z = Data.Points[0].Z / uor };
            }
        }

        /// <summary>The cell's name (its "name" value, written by Rewrite).</summary>
        public string Name
        {
            get { string text; return Data.Values.TryGetValue("name", out text) ? text : string.Empty; }
            set { Set("name", value ?? string.Empty); }
        }

        public string Description
        {
            get { string text; return Data.Values.TryGetValue("description", out text) ? text : string.Empty; }
            set { Set("description", value ?? string.Empty); }
        }

        /// <summary>The cell's scale (the same in each direction).</summary>
        public Point3d Scale
        {
            get { double s = Data.Values.ContainsKey("scale") ? Data.Number("scale") : 1; return new Point3d { X = s, Y = s, Z = s }; }
        }

        /// <summary>The cell's rotation in plan by its angle.</summary>
        public Matrix3d Rotation
        {
            get
            {
                double a = Data.Number("angle") * System.Math.PI / 180, c = System.Math.Cos(a), s = System.Math.Sin(a);
                return new Matrix3d { RowX = new Point3d { X = c, Y = -s }, RowY = new Point3d { X = s, Y = c }, RowZ = new Point3d { Z = 1 } };
            }
        }

        /// <summary>Maps the cell's own points and those of the components it was made from.</summary>
        internal override void MapPoints(System.Func<Bentley.GeometryNET.DPoint3d, Bentley.GeometryNET.DPoint3d> map)
        {
            base.MapPoints(map);
            System.Collections.Generic.List<_Element> made;
            if (Made.TryGetValue(Data, out made))
                foreach (_Element component in made)
                    ((ElementObject)component).MapPoints(map);
        }

        public int DrawToEnhancedMetafile(int Width, int Height, bool DrawBackGround)
        {
            throw new System.NotSupportedException("The stand-in host draws no pictures");
        }
    }
}
