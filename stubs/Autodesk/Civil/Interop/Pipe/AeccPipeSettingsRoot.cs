// Stand-in for Autodesk.AECC.Interop.Pipe.AeccPipeSettingsRoot (Civil pipe-network COM interop): the drawing's
// pipe-network settings; PartLists are the part lists the drawing holds. The stand-in keeps them in the drawing's
// named-object dictionary "AECC_PART_LISTS": one dictionary a part list (key: its name), in it one Xrecord a part
// family (key: its name; data: (1 "Pipe"|"Structure") then one (300 size name) a size).
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AECC.Interop.Pipe
{
    public class AeccPipeSettingsRoot
    {
        internal const string DictionaryName = "AECC_PART_LISTS";
        private readonly Database database;

        internal AeccPipeSettingsRoot(Database database) { this.database = database; }

        public AeccPartLists PartLists => new AeccPartLists(database);
    }
}
