// Stand-in for the host's COM Application.CreateShapeElement1 as C# callers of the interop call it, the vertex array
// passed by reference (ref Point3d[]). An extension, so that Visual Basic callers, which cannot tell a by-reference
// overload from the by-value one, keep seeing the one instance method; declared in the global namespace, so that it is
// found however the caller names the interop namespace (a using directive or an alias).
internal static class ApplicationShapeByReference
{
    internal static Bentley.Interop.MicroStationDGN.ShapeElement CreateShapeElement1(this Bentley.Interop.MicroStationDGN.Application application,
        Bentley.Interop.MicroStationDGN._Element Template, ref Bentley.Interop.MicroStationDGN.Point3d[] Vertices,
        Bentley.Interop.MicroStationDGN.MsdFillMode FillMode = Bentley.Interop.MicroStationDGN.MsdFillMode.msdFillModeUseActive)
    {
        return application.CreateShapeElement1(Template, Vertices, FillMode);
    }
}
