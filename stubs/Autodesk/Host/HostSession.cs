// Plumbing of the Autodesk host stand-in (no host API): what the running program (stubs/acad) does to the
// host state: open, create, save and close drawings, and quit.
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace AutodeskHost
{
    public static class HostSession
    {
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
