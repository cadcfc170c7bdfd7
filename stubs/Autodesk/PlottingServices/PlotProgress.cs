// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotProgress: the progress a plot reports (ranges, positions,
// visibility); the status message is printed.
using System;
using AutodeskHost;

namespace Autodesk.AutoCAD.PlottingServices
{
    public class PlotProgress : IDisposable
    {
        private string status = "";

        public bool IsVisible { get; set; }
        public int LowerPlotProgressRange { get; set; }
        public int UpperPlotProgressRange { get; set; }
        public int PlotProgressPos { get; set; }
        public int LowerSheetProgressRange { get; set; }
        public int UpperSheetProgressRange { get; set; }
        public int SheetProgressPos { get; set; }
        /// <summary>
        /// Fixed at false: with no window nothing can cancel, unlike the host's dialog.
        /// </summary>
        public bool IsPlotCancelled => false;
        public bool IsSheetCancelled => false;

        public string StatusMsgString
        {
            get => status;
            set { status = value ?? ""; HostConsole.WriteLine(status); }
        }

        public void Dispose() => IsVisible = false;
    }
}
