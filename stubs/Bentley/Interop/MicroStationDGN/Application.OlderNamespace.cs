// Stand-in for the host's COM application under the interop's older namespace: the members of
// MicroStationDGN.Application that 222_SuperSection draws with, answered by this application's own members (the
// older namespace's point and matrix records are the same records as this namespace's; its elements are the same
// element objects).
using Bentley.Host;
using Old = global::MicroStationDGN;

namespace Bentley.Interop.MicroStationDGN
{
    public partial class Application
    {
        private static _Element Template(Old.Element template)
        {
            return (_Element)template;
        }

        private static Point3d[] Points(Old.Point3d[] points)
        {
            return System.Array.ConvertAll(points, p => (Point3d)p);
        }

        Old.Point3d Old.Application.Point3dFromXYZ(double X, double Y, double Z)
        {
            return new Old.Point3d { X = X, Y = Y, Z = Z };
        }

        Old.Point3d Old.Application.Point3dZero()
        {
            return Point3dZero();
        }

        Old.Matrix3d Old.Application.Matrix3dIdentity()
        {
            return Matrix3dIdentity();
        }

        Old.Element Old.Application.CreateLineElement1(Old.Element Template, ref Old.Point3d[] Vertices)
        {
            return (Old.Element)CreateLineElement1(Application.Template(Template), Points(Vertices));
        }

        Old.Element Old.Application.CreateLineElement2(Old.Element Template, ref Old.Point3d StartPoint, ref Old.Point3d EndPoint)
        {
            Point3d start = StartPoint, end = EndPoint;
            return (Old.Element)CreateLineElement2(Application.Template(Template), ref start, ref end);
        }

        Old.Element Old.Application.CreateShapeElement1(Old.Element Template, ref Old.Point3d[] Vertices, Old.MsdFillMode FillMode)
        {
            return (Old.Element)CreateShapeElement1(Application.Template(Template), Points(Vertices), (MsdFillMode)FillMode);
        }

        Old.Element Old.Application.CreateCellElement1(string CellName, ref Old.Element[] Elements, ref Old.Point3d Origin, bool IsPointCell)
        {
            Element[] elements = System.Array.ConvertAll(Elements, e => (Element)e);
            Point3d origin = Origin;
            return (Old.Element)CreateCellElement1(CellName, ref elements, ref origin, IsPointCell);
        }

        Old.Element Old.Application.CreateCellElement2(string CellName, ref Old.Point3d Origin, ref Old.Point3d Scale, bool TrueScale, ref Old.Matrix3d Rotation)
        {
            Point3d origin = Origin, scale = Scale;
            Matrix3d rotation = Rotation;
            return (Old.Element)CreateCellElement2(CellName, ref origin, ref scale, TrueScale, ref rotation);
        }

        Old.Element Old.Application.CreateCellElement3(string CellName, ref Old.Point3d Origin, bool TrueScale)
        {
            Point3d origin = Origin;
            return (Old.Element)CreateCellElement3(CellName, ref origin, TrueScale);
        }

        Old.TextNodeElement Old.Application.CreateTextNodeElement1(Old.Element Template, ref Old.Point3d Origin, ref Old.Matrix3d Rotation)
        {
            Point3d origin = Origin;
            Matrix3d rotation = Rotation;
            return (Old.TextNodeElement)CreateTextNodeElement1(Application.Template(Template), ref origin, ref rotation);
        }

        Old.Element Old.Application.CreateDimensionElement1(Old.Element Template, ref Old.Matrix3d Rotation, Old.MsdDimType Type, View View)
        {
            Matrix3d rotation = Rotation;
            return (Old.Element)CreateDimensionElement1(Application.Template(Template), ref rotation, (MsdDimType)Type, View);
        }

        /// <summary>The host's busy cursor: the stand-in has no cursor, so it prints the change.</summary>
        public void StartBusyCursor()
        {
            HostRuntime.Print("[Cursor] busy");
        }

        /// <summary>Ends the host's busy cursor: printed, as StartBusyCursor.</summary>
        public void EndBusyCursor()
        {
            HostRuntime.Print("[Cursor] normal");
        }
    }
}
