// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.AcSmDatabase, compiled into the part (215, under Autodesk.AutoCAD.Interop) that names
// the library: an open sheet-set database (AcSmHost.SmDatabase).
using AcSmHost;

namespace Autodesk.AutoCAD.Interop
{
    /// <summary>
    /// Wraps an in-memory AcSmHost.SmDatabase rather than a COM object as in the library. One made
    /// with no arguments has none, and the calls that need it throw a COMException.
    /// </summary>
    public class AcSmDatabase : IAcSmComponent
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

        public void LockDb(object pObject) => Open.Lock();
        public void UnlockDb(object pObject, bool bCommit = true) => Open.Unlock(bCommit);

        public Common.AcSmLockStatus GetLockStatus() =>
            Db == null || !Db.IsOpen ? Common.AcSmLockStatus.AcSmLockStatus_UnLocked : (Common.AcSmLockStatus)Db.LockStatus;


        public bool Equals(object obj) => obj is AcSmDatabase other && other.Db == Db;
        public int GetHashCode() => Db?.GetHashCode() ?? 0;
    }
}
