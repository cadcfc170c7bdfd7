// Stand-in for the host's COM Application.CreateLineElement1 as C# callers of the interop call it, the vertex array
// passed by reference (ref Point3d[]). An extension, so that Visual Basic callers, which cannot tell a by-reference
// overload from the by-value one, keep seeing the one instance method; in the global namespace, as
// ApplicationShapeByReference.
internal static class ApplicationLineByReference
{
    internal static Bentley.Interop.MicroStationDGN.LineElement CreateLineElement1(this Bentley.Interop.MicroStationDGN.Application application,
        Bentley.Interop.MicroStationDGN._Element Template, ref Bentley.Interop.MicroStationDGN.Point3d[] Vertices)
    {
        return application.CreateLineElement1(Template, Vertices);
    }
}
