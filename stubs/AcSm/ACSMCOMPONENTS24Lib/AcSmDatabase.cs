// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.AcSmDatabase, compiled into the part that names
// the library: an open sheet-set database (AcSmHost.SmDatabase). The same object is the newer library's
// AcSmDatabase (ACSMCOMPONENTS25Lib, declared by 067), as the host's component answers both.
using AcSmHost;

namespace ACSMCOMPONENTS24Lib
{
    public class AcSmDatabase : ACSMCOMPONENTS25Lib.AcSmDatabase, IAcSmComponent
    {
        internal SmDatabase Db;

        public AcSmDatabase() { }
        internal AcSmDatabase(SmDatabase db) { Db = db; }

        private SmDatabase Open => Db ?? throw new System.Runtime.InteropServices.COMException("No sheet set database", unchecked((int)0x80004003));

        public string GetTypeName() => "AcSmDatabase";
        public string GetName() => Open.Name;
        public void SetName(string name) { Open.CheckLocked(); Db.Name = name ?? ""; }
        public string GetDesc() => Open.Desc;
        public void SetDesc(string desc) { Open.CheckLocked(); Db.Desc = desc ?? ""; }
        public string GetFileName() => Open.FileName;
        public AcSmCustomPropertyBag GetCustomPropertyBag() => new AcSmCustomPropertyBag(Open.SheetSet);
        public AcSmDatabase GetDatabase() => this;
        public AcSmSheetSet GetSheetSet() => new AcSmSheetSet(Open.SheetSet);

        public override void LockDb(object pObject) => Open.Lock();
        public override void UnlockDb(object pObject, bool bCommit = true) => Open.Unlock(bCommit);

        public override ACSMCOMPONENTS25Lib.AcSmLockStatus GetLockStatus() =>
            Db == null || !Db.IsOpen ? ACSMCOMPONENTS25Lib.AcSmLockStatus.AcSmLockStatus_UnLocked : (ACSMCOMPONENTS25Lib.AcSmLockStatus)Db.LockStatus;


        public override bool Equals(object obj) => obj is AcSmDatabase other && other.Db == Db;
        public override int GetHashCode() => Db?.GetHashCode() ?? 0;
    }
}
