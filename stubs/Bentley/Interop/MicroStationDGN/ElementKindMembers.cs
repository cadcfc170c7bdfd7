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

        private static double PathLength(Point3d[] v)
        {
            double length = 0;
            for (int i = 1; i < v.Length; i++)
                length += Math.Sqrt((v[i].X - v[i - 1].X) * (v[i].X - v[i - 1].X) + (v[i].Y - v[i - 1].Y) * (v[i].Y - v[i - 1].Y) + (v[i].Z - v[i - 1].Z) * (v[i].Z - v[i - 1].Z));
            return length;
        }
    }
}
