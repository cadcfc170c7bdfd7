// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.AcSmSheetSetMgr, compiled into the part that
// names the library (it implements the part's own IAcSmSheetSetMgr declaration): creates, opens and closes
// sheet-set databases through AcSmHost.SheetSetStore.
using AcSmHost;

namespace ACSMCOMPONENTS24Lib
{
    public class AcSmSheetSetMgr : IAcSmSheetSetMgr
    {
        public AcSmDatabase CreateDatabase(string filename, string templatefilename = "0", bool bAlwaysCreate = true) =>
            new AcSmDatabase(SheetSetStore.Create(filename, templatefilename == "0" ? null : templatefilename, bAlwaysCreate));

        public AcSmDatabase OpenDatabase(string filename, bool bFailIfAlreadyOpen = true) =>
            new AcSmDatabase(SheetSetStore.Open(filename, bFailIfAlreadyOpen));

        public void Close(AcSmDatabase db) => SheetSetStore.Close(db?.Db);
    }
}
