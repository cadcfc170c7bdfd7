// Stand-in for Autodesk.AutoCAD.Interop.AcadDocument: a drawing as COM clients see it. SendCommand runs its text
// on the host's command line (a line break or space-ended text ends a command), in this drawing; PostCommand queues
// it to run after the command now running.
using System;
using AutodeskHost;

namespace Autodesk.AutoCAD.Interop
{
    public class AcadDocument : IAcadDocument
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

        /// <summary>Queues the text for the command line, to run when the command now running ends (as
        /// Document.SendStringToExecute does).</summary>
        public void PostCommand(string Command) => HostSession.Post(Document, Command);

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
