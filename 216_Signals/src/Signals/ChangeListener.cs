/*
 * Receives DgnEC instance change notifications by registering itself with the change adapter as
 * soon as it is constructed, so each new instance adds another listener. Only changes to classes
 * named WorkSetProperties are accepted. For those, a Removed record calls Program.ResetMainForm,
 * once per removed record in the batch, while Created and Updated records cause no action.
 * Relationship change records are walked, but no state triggers any action. IsSignal and IsLabel
 * identify the Signal and Label classes of the DgnCustomItemTypes_Signals schema by comparing the
 * schema and class names.
 */
using Bentley.DgnPlatformNET;

using Bentley.DgnPlatformNET.DgnEC;

using Bentley.EC.Persistence;

using Bentley.MstnPlatformNET;




using System.Collections.Generic;




using static Bentley.DgnPlatformNET.DgnEC.DgnInstanceChangeRecord;



namespace Signals

{
    public class ChangeListener : IDgnECNetChangeListener
    {

        public ChangeListener()

        {

            DgnECManager.Manager.GetDgnECChangeAdapter().RegisterListener(this);

        }



        ~ChangeListener()

        {
        }



        public bool IsHandled { get; set; }



        /// <summary>
        /// Only the class name is checked, so a class named WorkSetProperties from any schema
        /// passes, whatever the transaction type.
        /// </summary>
        bool IDgnECNetChangeListener.AcceptChangeFor(Bentley.ECObjects.Schema.IECClass ecClass, ChangeClassification transactionType)
        {

            return ecClass.Name == "WorkSetProperties";

        }

        void IDgnECNetChangeListener.DgnECInstancesChanged(IList<DgnInstanceChangeRecord> changeRecords, DgnFile file, ChangeClassification transactionType)
        {

            foreach (var record in changeRecords)
            {

                switch (record.ChangeState)
                {

                    case ChangeSetElementState.Created:

                        break;

                    case ChangeSetElementState.Removed:

                        Program.ResetMainForm();

                        break;

                    case ChangeSetElementState.Updated:

                        break;

                };

            }

        }



        int IDgnECNetChangeListener.GetPriority()
        {

            // A fixed priority of 4 is reported to the change adapter.
            return 4;

        }



        void IDgnECNetChangeListener.RelationshipsChanged(IList<DgnRelationChangeRecord> changeRecords, IList<DgnFile> files, ChangeClassification transactionType)
        {

            foreach (var record in changeRecords)
            {

                switch (record.ChangeState)
                {

                    case ChangeSetElementState.Created:

                        break;

                    case ChangeSetElementState.Removed:

                        break;

                    case ChangeSetElementState.Updated:

                        break;

                };

            }

        }



        private bool IsSignal(Bentley.ECObjects.Schema.IECClass ecClass)
        {

            return ecClass.Schema.Name == "DgnCustomItemTypes_Signals" && ecClass.Name == "Signal";

        }



        private bool IsLabel(Bentley.ECObjects.Schema.IECClass ecClass)
        {

            return ecClass.Schema.Name == "DgnCustomItemTypes_Signals" && ecClass.Name == "Label";

        }



        private void UpdateLabel(DgnInstanceChangeRecord record)
        {

        }



        private void DeleteLabel(DgnInstanceChangeRecord record)
        {

        }

    }

}
