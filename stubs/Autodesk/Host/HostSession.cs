// Plumbing of the Autodesk host stand-in (no host API): what the running program (stubs/acad) does to the
// host state: open, create, save and close drawings, quit, and the text plug-ins send to the command line.
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace AutodeskHost
{
    public static class HostSession
    {
        private static readonly Queue<(Document document, string text)> posted = new Queue<(Document, string)>();

        /// <summary>Text a plug-in sent to a drawing's command line, run by the program after the current command.</summary>
        public static void Post(Document document, string text) => posted.Enqueue((document, text));

        public static bool TryTakePosted(out Document document, out string text)
        {
            document = null; text = null;
            if (posted.Count == 0) return false;
            (document, text) = posted.Dequeue();
            return true;
        }

        public static void ClearPosted() => posted.Clear();

        /// <summary>The drawing's command events: a command starts, ends, or is cancelled (or fails).</summary>
        public static void CommandWillStart(Document document, string name) => document?.OnCommand(name.ToUpperInvariant(), 0);
        public static void CommandEnded(Document document, string name) => document?.OnCommand(name.ToUpperInvariant(), 1);
        public static void CommandCancelled(Document document, string name) => document?.OnCommand(name.ToUpperInvariant(), 2);

        public static Document New(string path)
        {
            var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Add(null);
            if (!string.IsNullOrEmpty(path)) doc.Name = path;
            return doc;
        }

        public static Document Open(string path) => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(path);

        public static void Save(Document doc, string path)
        {
            doc.Database.SaveAs(path, DwgVersion.Current);
            doc.Name = path;
        }

        public static void Close(Document doc) => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Remove(doc);

        /// <summary>Raises the host's quit events and closes every drawing.</summary>
        public static void Quit()
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.RaiseQuit();
            foreach (var d in Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager) Close(d);
        }
    }
}
