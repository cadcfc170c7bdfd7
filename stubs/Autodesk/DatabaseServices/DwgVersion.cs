// Stand-in for Autodesk.AutoCAD.DatabaseServices.DwgVersion: the drawing-file version asked for on save (the
// stand-in writes its one plain format whatever is asked).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum DwgVersion
    {
        AC1015 = 23,
        AC1018 = 25,
        AC1021 = 27,
        AC1024 = 29,
        AC1027 = 31,
        AC1032 = 33,
        Current = 33,
        Newest = 33,
        MC0To0 = 0,
    }
}
