// Stand-in for Autodesk.AutoCAD.PlottingServices.PlotEngine. The host's renderer is not rebuilt: a document
// plotted to a file (at the given path, the device's extension added when it has none) names the device, the
// drawing and, one line a page, each layout with its media: a plain text file, or for a PDF device a PDF with
// one page a layout carrying those lines as text (so PDF tools can read and merge it). The steps must come in
// the host's order (BeginPlot, BeginDocument, BeginPage, graphics, EndPage, EndDocument, EndPlot); a page needs
// validated plot info, and no page of a document may follow the one begun as its last.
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
        private bool lastPageBegun;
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
            lastPageBegun = false;
            step = Step.Document;
        }

        public void BeginPage(PlotPageInfo pageInfo, PlotInfo plotInfo, bool lastPage, object parameters)
        {
            Expect(Step.Document, "BeginPage");
            if (lastPageBegun) throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "eInvalidInput: BeginPage after the last page");
            lastPageBegun = lastPage;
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
                if (Plotters.FileExtension(device) == ".pdf" && path.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase))
                    File.WriteAllBytes(path, PdfDocument(pages));
                else
                {
                    var lines = new List<string> { "PLOT " + device, "DRAWING " + documentName };
                    lines.AddRange(pages);
                    File.WriteAllLines(path, lines);
                }
            }
            step = Step.Plot;
        }

        /// <summary>A PDF of one ledger page a plotted layout, each with the device, drawing and page lines as text.</summary>
        private byte[] PdfDocument(List<string> pageLines)
        {
            var objects = new List<string>();
            int pageCount = pageLines.Count;
            string kids = "";
            for (int i = 0; i < pageCount; i++) kids += (4 + 2 * i) + " 0 R ";
            objects.Add("<< /Type /Catalog /Pages 2 0 R >>");
            objects.Add("<< /Type /Pages /Kids [" + kids + "] /Count " + pageCount + " >>");
            objects.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>");
            foreach (string page in pageLines)
            {
                string text = "BT /F1 12 Tf 36 740 Td";
                foreach (string line in new[] { "PLOT " + device, "DRAWING " + documentName, page })
                    text += " (" + line.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)") + ") Tj 0 -16 Td";
                text += " ET";
                int contents = objects.Count + 2;
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 1224 792] /Resources << /Font << /F1 3 0 R >> >> /Contents " + contents + " 0 R >>");
                objects.Add("<< /Length " + System.Text.Encoding.ASCII.GetByteCount(text) + " >>\nstream\n" + text + "\nendstream");
            }
            var pdf = new System.Text.StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            for (int i = 0; i < objects.Count; i++)
            {
                offsets.Add(System.Text.Encoding.ASCII.GetByteCount(pdf.ToString()));
                pdf.Append(i + 1).Append(" 0 obj\n").Append(objects[i]).Append("\nendobj\n");
            }
            int xref = System.Text.Encoding.ASCII.GetByteCount(pdf.ToString());
            pdf.Append("xref\n0 ").Append(objects.Count + 1).Append("\n0000000000 65535 f \n");
            foreach (int offset in offsets) pdf.Append(offset.ToString("D10")).Append(" 00000 n \n");
            pdf.Append("trailer\n<< /Size ").Append(objects.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            return System.Text.Encoding.ASCII.GetBytes(pdf.ToString());
        }

        public void EndPlot(object parameters) { Expect(Step.Plot, "EndPlot"); step = Step.None; }

        public void Dispose()
        {
            if (PlotFactory.Running == this) PlotFactory.Running = null;
        }
    }
}
