// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.AcSmSheetSetMgr, compiled into the part that
// names the library : creates, opens and closes
// sheet-set databases through AcSmHost.SheetSetStore.
using AcSmHost;

namespace Autodesk.AutoCAD.Interop
{
    public class AcSmSheetSetMgr
    {
        public AcSmDatabase CreateDatabase(string filename, string templatefilename = "0", bool bAlwaysCreate = true) =>
            new AcSmDatabase(SheetSetStore.Create(filename, templatefilename == "0" ? null : templatefilename, bAlwaysCreate));

        public AcSmDatabase OpenDatabase(string filename, bool bFailIfAlreadyOpen = true) =>
            new AcSmDatabase(SheetSetStore.Open(filename, bFailIfAlreadyOpen));

        public void Close(AcSmDatabase db) => SheetSetStore.Close(db?.Db);
    }
}
