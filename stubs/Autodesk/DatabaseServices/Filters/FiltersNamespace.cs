// Stand-in for the Autodesk.AutoCAD.DatabaseServices.Filters namespace: plug-ins import it (173_RalbeZa) without
// using any of its types, so the stand-in only declares the namespace.
namespace Autodesk.AutoCAD.DatabaseServices.Filters
{
    internal static class FiltersNamespace { }
}
