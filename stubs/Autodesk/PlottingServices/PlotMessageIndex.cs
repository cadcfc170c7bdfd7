// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotMessageIndex: the captions of the plot progress dialog.
namespace Autodesk.AutoCAD.PlottingServices
{
    public enum PlotMessageIndex
    {
        DialogTitle = 0, CancelJobButtonMessage = 1, CancelSheetButtonMessage = 2, SheetSetProgressCaption = 3,
        SheetProgressCaption = 4, Status = 5, SheetName = 6, SheetProgress = 7,
    }
}
