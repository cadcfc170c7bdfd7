// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotProgressDialog: keeps the captions and progress values a
// plot sets (no window; the status message is printed).
using System;
using System.Collections.Generic;
using AutodeskHost;

namespace Autodesk.AutoCAD.PlottingServices
{
    public class PlotProgressDialog : IDisposable
    {
        private readonly Dictionary<PlotMessageIndex, string> messages = new Dictionary<PlotMessageIndex, string>();
        private string status = "";

        public PlotProgressDialog(bool isPreview, int sheetCount, bool showCancelSheetButton) { SheetCount = sheetCount; }

        public int SheetCount { get; }
        public bool IsVisible { get; set; }
        public int LowerPlotProgressRange { get; set; }
        public int UpperPlotProgressRange { get; set; }
        public int PlotProgressPos { get; set; }
        public int LowerSheetProgressRange { get; set; }
        public int UpperSheetProgressRange { get; set; }
        public int SheetProgressPos { get; set; }
        public bool IsPlotCancelled => false;
        public bool IsSheetCancelled => false;

        public string StatusMsgString
        {
            get => status;
            set { status = value ?? ""; HostConsole.WriteLine(status); }
        }

        public void set_PlotMsgString(PlotMessageIndex index, string message) => messages[index] = message;
        public string get_PlotMsgString(PlotMessageIndex index) => messages.TryGetValue(index, out var m) ? m : "";

        public void OnBeginPlot() { }
        public void OnEndPlot() { }
        public void OnBeginSheet() { }
        public void OnEndSheet() { }

        public void Dispose() => IsVisible = false;
    }
}
