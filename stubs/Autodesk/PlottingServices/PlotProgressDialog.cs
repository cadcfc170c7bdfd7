// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotProgressDialog: keeps the captions a plot sets (no window);
// the progress values are its PlotProgress base's.
using System;
using System.Collections.Generic;
using AutodeskHost;

namespace Autodesk.AutoCAD.PlottingServices
{
    public class PlotProgressDialog : PlotProgress
    {
        private readonly Dictionary<PlotMessageIndex, string> messages = new Dictionary<PlotMessageIndex, string>();

        /// <summary>
        /// Ignores isPreview and showCancelSheetButton, which set the host dialog's mode and Cancel
        /// Sheet button.
        /// </summary>
        public PlotProgressDialog(bool isPreview, int sheetCount, bool showCancelSheetButton) { SheetCount = sheetCount; }

        public int SheetCount { get; }

        public void set_PlotMsgString(PlotMessageIndex index, string message) => messages[index] = message;
        public string get_PlotMsgString(PlotMessageIndex index) => messages.TryGetValue(index, out var m) ? m : "";

        public void OnBeginPlot() { }
        public void OnEndPlot() { }
        public void OnBeginSheet() { }
        public void OnEndSheet() { }
    }
}
