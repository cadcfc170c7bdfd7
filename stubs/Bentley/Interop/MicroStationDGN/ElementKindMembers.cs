// Stand-in for members of the host's COM element interfaces (Bentley.Interop.MicroStationDGN.Element, LineElement,
// ComplexStringElement) that the parts call: the element kind tests and casts, and a line's or complex string's
// start point, end point and length (master units). Internal, as the interfaces they extend.
using System;

namespace Bentley.Interop.MicroStationDGN
{
    internal static class ElementKindMembers
    {
        extension(Element element)
        {
            public bool IsArcElement() { return element is ArcElement; }
            public ArcElement AsArcElement() { return (ArcElement)element; }
            public bool IsComplexStringElement() { return element is ComplexStringElement; }
            public ComplexStringElement AsComplexStringElement() { return (ComplexStringElement)element; }
            public ComplexShapeElement AsComplexShapeElement() { return (ComplexShapeElement)element; }
            public bool IsComplexElement() { return element is ComplexElement; }
            public ComplexElement AsComplexElement() { return (ComplexElement)element; }
            /// <summary>The stand-in's files hold no multi-lines.</summary>
            public bool IsMultiLineElement() { return element.Type == MsdElementType.msdElementTypeMultiLine; }
        }

        extension(LineElement line)
        {
            public Point3d StartPoint { get { return line.GetVertices()[0]; } }
            public Point3d EndPoint { get { Point3d[] v = line.GetVertices(); return v[v.Length - 1]; } }
            public double Length { get { return PathLength(line.GetVertices()); } }
        }

        extension(ComplexStringElement chain)
        {
            /// <summary>The chain's points in order (the stand-in keeps a complex string as its corners).</summary>
            public Point3d[] GetVertices() { return ((Bentley.Host.Com.ComplexStringElementObject)chain).Vertices(); }
            public Point3d StartPoint { get { return chain.GetVertices()[0]; } }
            public Point3d EndPoint { get { Point3d[] v = chain.GetVertices(); return v[v.Length - 1]; } }
            public double Length { get { return PathLength(chain.GetVertices()); } }
        }

        extension(ComplexShapeElement shape)
        {
            /// <summary>The shape's components: lines between its corners.</summary>
            public ElementEnumerator GetSubElements() { return Segments((Bentley.Host.Com.ElementObject)shape); }
            public bool IsClosedElement() { return true; }
            /// <summary>Whether the shape is a hole (its "hole" value; the stand-in's shapes are solids unless marked).</summary>
            public bool IsHole { get { return ((Bentley.Host.Com.ElementObject)shape).Data.Values.ContainsKey("hole"); } }
            /// <summary>The enclosed area in square master units.</summary>
            public double Area()
            {
                Point3d[] v = shape.ConstructVertexList(0);
                double twice = 0;
                for (int i = 0; i < v.Length; i++)
                    twice += v[i].X * v[(i + 1) % v.Length].Y - v[(i + 1) % v.Length].X * v[i].Y;
                return Math.Abs(twice) / 2;
            }
        }

        extension(ComplexElement complex)
        {
            /// <summary>The components: a cell's elements, a complex chain's or shape's lines between its corners.</summary>
            public ElementEnumerator GetSubElements()
            {
                CellElement cell = complex as CellElement;
                return cell != null ? cell.GetSubElements() : Segments((Bentley.Host.Com.ElementObject)complex);
            }
        }

        extension(CellElement cell)
        {
            /// <summary>Starts MoveToNextElement over from the cell's first component.</summary>
            public void ResetElementEnumeration() { ((Bentley.Host.Com.CellElementObject)cell).ResetEnumeration(); }
            /// <summary>The host's form with the native enumeration handle (not used by the stand-in).</summary>
            public bool MoveToNextElement(bool EnterComplexElements, ref int handle) { return cell.MoveToNextElement(EnterComplexElements); }
        }

        extension(TextElement text)
        {
            /// <summary>Writes the value into the text's enter-data field (1 first), filled out or cut to the field's length; nothing when the text has no such field.</summary>
            public void set_DataEntryRegionText(int Index, string value)
            {
                System.Collections.Generic.List<DataEntryRegion> regions = DataEntryRegion.Find(text.Text);
                if (Index < 1 || Index > regions.Count)
                    return;
                DataEntryRegion region = regions[Index - 1];
                string field = (value ?? string.Empty).PadRight(region.Length, '_').Substring(0, region.Length);
                text.Text = text.Text.Substring(0, region.Start) + field + text.Text.Substring(region.Start + region.Length);
            }
        }

        private static ElementEnumerator Segments(Bentley.Host.Com.ElementObject chain)
        {
            System.Collections.Generic.List<_Element> lines = new System.Collections.Generic.List<_Element>();
            for (int i = 1; i < chain.Data.Points.Count; i++)
            {
                Bentley.Host.ElementData line = new Bentley.Host.ElementData { Type = "Line", Level = chain.Data.Level, Model = chain.Data.Model };
                line.Points.Add(chain.Data.Points[i - 1]);
                line.Points.Add(chain.Data.Points[i]);
                lines.Add(Bentley.Host.Com.ElementObject.From(line));
            }
            return new ElementEnumerator(lines);
        }

        private static double PathLength(Point3d[] v)
        {
            double length = 0;
            for (int i = 1; i < v.Length; i++)
                length += Math.Sqrt((v[i].X - v[i - 1].X) * (v[i].X - v[i - 1].X) + (v[i].Y - v[i - 1].Y) * (v[i].Y - v[i - 1].Y) + (v[i].Z - v[i - 1].Z) * (v[i].Z - v[i - 1].Z));
            return length;
        }
    }
}
