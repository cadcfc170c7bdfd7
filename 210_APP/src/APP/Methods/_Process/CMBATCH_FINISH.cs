/*
 * Handles the batch-finish message. If a report document exists, it saves the report files into
 * the host temp folder and logs the steps. Because exceptions are swallowed, the CADMANAGE BATCH
 * EXIT keyin is sent even when saving fails.
 */
namespace APP.Methods._Process
{
    using APP;
    using BRIVABEX.Messaging;


    using APP.Documents.ProcessingInstructions;

    internal class CMBATCH_FINISH
    {
        internal Application App;
        
        internal CMBATCH_FINISH(Application app)
        {
            this.App = app;
        }

        internal void ReceivedMessage()
        {
            try
            {
                if (this.App.reportdoc != null)
                {
                    this.App.WriteToLog(".. Save report files");
                    this.App.Process.SaveReportFiles(this.App.reportdoc, this.App.HostTempFolderPath);
                }

                this.App.WriteToLog(".. Finished");
            }
            catch { }

            this.App.SendMessage("SendMicroStationKeyin:CADMANAGE BATCH EXIT");
        }
    }
}
