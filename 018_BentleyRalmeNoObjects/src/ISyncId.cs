/*
 * Exposes an object's SyncId and lets callers replace it through SetSyncId.
 */
namespace Bentley.RalmeNo.Objects
    {
    public interface ISyncId
        {
        SyncId SyncId { get; }

        void SetSyncId (SyncId syncId);
        }
    }
