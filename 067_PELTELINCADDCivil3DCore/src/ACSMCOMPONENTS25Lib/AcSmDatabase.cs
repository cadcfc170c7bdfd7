namespace ACSMCOMPONENTS25Lib
{
    /// <summary>
    /// The sheet-set database as AutoCADDatabaseUtilities locks and unlocks it: the members of IAcSmDatabase it
    /// calls. A class rather than the coclass interface, since IAcSmDatabase's vtable gap (_VtblGap1_22) can't be
    /// implemented by a managed class under this runtime; the host's database object derives from it.
    /// </summary>
    public abstract class AcSmDatabase
    {
        public abstract void LockDb(object pObject);

        public abstract void UnlockDb(object pObject, bool bCommit = true);

        public abstract AcSmLockStatus GetLockStatus();
    }
}
