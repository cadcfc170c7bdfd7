// Stand-in for Autodesk.AutoCAD.DatabaseServices.PlotStyleNameType: how an object's plot style is given.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum PlotStyleNameType
    {
        PlotStyleNameByLayer = 0,
        PlotStyleNameByBlock = 1,
        PlotStyleNameIsDictionaryDefault = 2,
        PlotStyleNameById = 3,
    }
}
