namespace Bentley.RalmeNo.Objects
{
    public partial class ModelLightweightClass
    {
        /// <summary>
        /// Sets the dirty checking delegates of a class whose instances need nothing disposed (the geometry model's geometric entities).
        /// </summary>
        public void SetDirtyCheckingDelegates(GetSnapshotDelegate getSnapshotDelegate, SynchronizeInstanceDelegate synchronizeIntanceDelegate)
        {
            SetDirtyCheckingDelegates(getSnapshotDelegate, synchronizeIntanceDelegate, null);
        }
    }
}
