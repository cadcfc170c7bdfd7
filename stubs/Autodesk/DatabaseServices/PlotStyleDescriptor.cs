// Stand-in for Autodesk.AutoCAD.DatabaseServices.PlotStyleDescriptor: a plot style by kind and, for a named one, its
// name and dictionary entry.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct PlotStyleDescriptor
    {
        public PlotStyleDescriptor(ObjectId id, PlotStyleNameType type, string styleName) { PlotStyleNameId = id; Type = type; StyleName = styleName; }
        public ObjectId PlotStyleNameId { get; }
        public PlotStyleNameType Type { get; }
        public string StyleName { get; }
    }
}
