// Stand-in for Autodesk.AutoCAD.Interop.AcadDocument: a drawing as COM clients see it. SendCommand runs its text
// on the host's command line (a line break or space-ended text ends a command), in this drawing.
using System;
using AutodeskHost;

namespace Autodesk.AutoCAD.Interop
{
    public class AcadDocument
    {
        internal AcadDocument(ApplicationServices.Document document) { Document = document; }

        internal ApplicationServices.Document Document { get; }

        public string Name => System.IO.Path.GetFileName(Document.Name);
        public string FullName => Document.Name;
        /// <summary>The host's COM application object.</summary>
        public AcadApplication Application => new AcadApplication();

        /// <summary>Closes the drawing; with SaveChanges true it is saved first (under FileName when one is given).</summary>
        public void Close(object SaveChanges, object FileName)
        {
            if (SaveChanges is bool save && save) Document.Database.SaveAs(FileName as string ?? Document.Name, DatabaseServices.DwgVersion.Current);
            Document.CloseAndDiscard();
        }

        public void SendCommand(string Command)
        {
            if (string.IsNullOrWhiteSpace(Command)) return;
            if (HostCommandLine.Run == null) throw new InvalidOperationException("No command line runs the host");
            ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = Document;
            foreach (string line in Command.Split(new[] { '\n', '\r' }, StringSplitOptions.RemoveEmptyEntries))
                HostCommandLine.Run(line.TrimEnd());
        }
    }
}
