// Stand-in for the Autodesk.Aec.Geometry namespace: plug-ins import it (107_PelteNia) without using any of its
// types, so the stand-in only declares the namespace.
namespace Autodesk.Aec.Geometry
{
    internal static class AecGeometryNamespace { }
}
