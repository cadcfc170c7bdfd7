/*
 * Locks and unlocks a sheet set database (AcSmDatabase), acting only when its current lock status
 * allows it. LockDatabase locks only an unlocked database. UnlockDatabase releases only a lock
 * held locally. Each returns true when it changed the lock and false when it left the database as
 * it was, so a caller can tell whether it now holds the lock.
 */
using Acmgd = Autodesk.AutoCAD.ApplicationServices.Application;
using ACSMCOMPONENTS25Lib;


namespace PELTELIN.CADD.Civil3D.Core
{
  public class AutoCADDatabaseUtilities
  {

    //-------------------------------------------------------------------------------------

    #region Sheet Database Methods

    /// <summary>Lock the Sheet Database</summary>
    public static bool LockDatabase(AcSmDatabase oSheetDb)
    {
      // Any status other than unlocked, such as a lock held elsewhere, returns false without
      // calling LockDb.
      if (oSheetDb.GetLockStatus() == AcSmLockStatus.AcSmLockStatus_UnLocked)
      {
        // The database itself is passed as the object to lock, so the whole sheet set is locked
        // rather than a single component.
        oSheetDb.LockDb(oSheetDb);
        return true;
      }
      else
        return false;

    } //end LockDatabase

    #endregion Sheet Database Methods

    //-------------------------------------------------------------------------------------

    #region AutoCAD Drawing Methods

    /// <summary>Unlock the Sheet Database</summary>
    public static bool UnlockDatabase(AcSmDatabase oSheetDb)
    {
      // Only a local lock is released; an unlocked database or one locked elsewhere returns false
      // untouched.
      if (oSheetDb.GetLockStatus() == AcSmLockStatus.AcSmLockStatus_Locked_Local)
      {
        oSheetDb.UnlockDb(oSheetDb, true);
        return true;
      }
      else
        return false;

    } //end UnlockDatabase

    #endregion AutoCAD Drawing Methods

    //-------------------------------------------------------------------------------------

  } //end AutoCADDatabaseUtilities

} //namespace
