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
