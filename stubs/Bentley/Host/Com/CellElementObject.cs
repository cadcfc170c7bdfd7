// Stand-in for the host's COM cell element (Bentley.Interop.MicroStationDGN.CellElement): a placed cell (Cells). Its
// components are the elements of the library cell it was placed from (the stand-in keeps no components on a placed
// cell, so a component replaced through this object lives as long as the object).
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class CellElementObject : ElementObject, CellElement
    {
        internal CellElementObject(ElementData data) : base(data) { }

        private System.Collections.Generic.List<_Element> components;
        private int current = -1;

        private System.Collections.Generic.List<_Element> Components
        {
            get
            {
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
        /// Moves the cell's origin by the transform (master units) and scales and turns it by the transform's matrix, held
        /// for Rewrite.
        /// </summary>
        public void Transform(ref Transform3d Transform3d)
        {
            Transform3d t = Transform3d;
            double uor = Data.Model == null ? (HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster) : Data.Model.UorPerMaster;
            for (int i = 0; i < Data.Points.Count; i++)
            {
                double x = Data.Points[i].X / uor, y = Data.Points[i].Y / uor, z = Data.Points[i].Z / uor;
                Data.Points[i] = new Bentley.GeometryNET.DPoint3d(
                    (t.RowX.X * x + t.RowX.Y * y + t.RowX.Z * z + t.TranslationX) * uor,
                    (t.RowY.X * x + t.RowY.Y * y + t.RowY.Z * z + t.TranslationY) * uor,
                    (t.RowZ.X * x + t.RowZ.Y * y + t.RowZ.Z * z + t.TranslationZ) * uor);
            }
            double scale = System.Math.Sqrt(t.RowX.X * t.RowX.X + t.RowY.X * t.RowY.X);
            Set("scale", Data.Number("scale") * scale);
            Set("angle", Data.Number("angle") + System.Math.Atan2(t.RowY.X, t.RowX.X) * 180 / System.Math.PI);
        }

        public ElementEnumerator GetSubElements()
        {
            return new ElementEnumerator(new System.Collections.Generic.List<_Element>(Components));
        }

        public bool MoveToNextElement(bool EnterComplexElements = false)
        {
            return ++current < Components.Count;
        }

        public _Element CopyCurrentElement()
        {
            return Components[current];
        }

        public void ReplaceCurrentElement(_Element NewElement)
        {
            Components[current] = NewElement;
        }

        public int DrawToEnhancedMetafile(int Width, int Height, bool DrawBackGround)
        {
            throw new System.NotSupportedException("The stand-in host draws no pictures");
        }
    }
}
