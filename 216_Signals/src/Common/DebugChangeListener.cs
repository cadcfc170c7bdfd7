/*
 * Registers itself as an EC change listener when constructed and accepts every change
 * notification, but its relationship and instance change callbacks do nothing with the records
 * they receive.
 */
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.EC.Persistence;
using System.Collections.Generic;

namespace Common
{
    public class DebugChangeListener : IDgnECNetChangeListener
    {
        public DebugChangeListener()
        {
            // Registration happens in the constructor, so creating an instance is enough to start
            // receiving notifications from the adapter.
            DgnECManager.Manager.GetDgnECChangeAdapter().RegisterListener(this);
        }

        ~DebugChangeListener()
        {
        }

        public bool IsHandled { get; set; }

        // Bentley.DgnPlatformNET.DgnEC.IDgnECNetChangeListener
        bool IDgnECNetChangeListener.AcceptChangeFor(Bentley.ECObjects.Schema.IECClass ecClass, ChangeClassification transactionType)
        {
            // Accepting every class and transaction type means the change callbacks below are
            // invoked for all EC changes.
            return true;
        }

        // Bentley.DgnPlatformNET.DgnEC.IDgnECNetChangeListener
        void IDgnECNetChangeListener.RelationshipsChanged(IList<DgnRelationChangeRecord> changeRecords, IList<DgnFile> files, ChangeClassification transactionType)
        {
        }

        // Bentley.DgnPlatformNET.DgnEC.IDgnECNetChangeListener
        void IDgnECNetChangeListener.DgnECInstancesChanged(IList<DgnInstanceChangeRecord> changeRecords, DgnFile file, ChangeClassification transactionType)
        {
        }

        // Bentley.DgnPlatformNET.DgnEC.IDgnECNetChangeListener
        int IDgnECNetChangeListener.GetPriority()
        {
            return 1000;
        }
    }
}
