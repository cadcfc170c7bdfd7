// Stand-in for Autodesk.AECC.Interop.UiPipe.AeccPipeDocument (Civil pipe-network COM interop): a drawing's COM
// document; Settings is its pipe-network settings root.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AECC.Interop.UiPipe
{
    public class AeccPipeDocument
    {
        private readonly Database database;

        internal AeccPipeDocument(Database database) { this.database = database; }

        public object Settings => new Autodesk.AECC.Interop.Pipe.AeccPipeSettingsRoot(database);
    }
}
