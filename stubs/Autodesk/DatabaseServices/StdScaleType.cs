// Stand-in for Autodesk.AutoCAD.DatabaseServices.StdScaleType: the standard plot scales (those the parts name).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum StdScaleType { ScaleToFit = 0, StdScale1To1 = 16 }
}
