// Stand-in for Autodesk.AutoCAD.DatabaseServices.PlotRotation: the turn of the plot on the paper.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum PlotRotation
    {
        Degrees000,
        Degrees090,
        Degrees180,
        Degrees270,
    }
}
