// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotEngine. The host's renderer is not rebuilt: a document
// plotted to a file becomes a plain text file (at the given path, the device's extension added when it has
// none) naming the device, the drawing and, one line a page, each layout with its media. The steps must come in
// the host's order (BeginPlot, BeginDocument, BeginPage, graphics, EndPage, EndDocument, EndPlot); a page needs
// validated plot info.
using System;
using System.Collections.Generic;
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;
using AutodeskHost;

namespace Autodesk.AutoCAD.PlottingServices
{
    public class PlotEngine : IDisposable
    {
        private enum Step { None, Plot, Document, Page }
        private Step step = Step.None;
        private string fileName;
        private string documentName;
        private string device;
        private readonly List<string> pages = new List<string>();

        internal PlotEngine() { }

        public bool IsBackgroundPackaging => false;

        private void Expect(Step expected, string what)
        {
            if (step != expected) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: " + what + " out of order");
        }

        public void BeginPlot(PlotProgressDialog dialog, object parameters) { Expect(Step.None, "BeginPlot"); step = Step.Plot; }

        public void BeginDocument(PlotInfo plotInfo, string documentName, object parameters, int copies, bool plotToFile, string fileName)
        {
            Expect(Step.Plot, "BeginDocument");
            if (!plotInfo.IsValidated) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: plot info not validated");
            this.documentName = documentName;
            device = plotInfo.ValidatedSettings.PlotConfigurationName;
            this.fileName = plotToFile ? fileName : null;
            pages.Clear();
            step = Step.Document;
        }

        public void BeginPage(PlotPageInfo pageInfo, PlotInfo plotInfo, bool lastPage, object parameters)
        {
            Expect(Step.Document, "BeginPage");
            if (!plotInfo.IsValidated) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: plot info not validated");
            var layout = (Layout)plotInfo.Layout.Target;
            pages.Add("PAGE " + layout.LayoutName + " | " + plotInfo.ValidatedSettings.CanonicalMediaName);
            step = Step.Page;
        }

        public void BeginGenerateGraphics(object parameters) => Expect(Step.Page, "BeginGenerateGraphics");
        public void EndGenerateGraphics(object parameters) => Expect(Step.Page, "EndGenerateGraphics");

        public void EndPage(object parameters) { Expect(Step.Page, "EndPage"); step = Step.Document; }

        public void EndDocument(object parameters)
        {
            Expect(Step.Document, "EndDocument");
            if (fileName != null)
            {
                string path = Path.HasExtension(fileName) ? fileName : fileName + Plotters.FileExtension(device);
                string folder = Path.GetDirectoryName(Path.GetFullPath(path));
                if (!Directory.Exists(folder)) throw new Runtime.Exception(Runtime.ErrorStatus.FileNotFound, "eFileNotFound: " + folder);
                var lines = new List<string> { "PLOT " + device, "DRAWING " + documentName };
                lines.AddRange(pages);
                File.WriteAllLines(path, lines);
            }
            step = Step.Plot;
        }

        public void EndPlot(object parameters) { Expect(Step.Plot, "EndPlot"); step = Step.None; }

        public void Dispose()
        {
            if (PlotFactory.Running == this) PlotFactory.Running = null;
        }
    }
}
