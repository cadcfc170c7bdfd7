/*
 * Handles the batch startup message by loading ProcessDocument.xml from the host temp folder,
 * logging the outcome and preparing the run, then telling the host to move on. A null document
 * sends the BATCH EXIT keyin and returns early; every other path ends with the BATCH NEXT keyin.
 * An empty operation list gets a new empty report. A non-empty list only has its instructions XML
 * and the expanded MS_RFDIR value written to the log, leaving reportdoc null.
 */
#region USING DIRECTIVES

using System;
using System.Diagnostics;
using System.Security;
using System.Security.Permissions;
using System.Security.Policy;
using Microsoft.Win32;


#endregion


namespace APP.Methods._Process
{
    #region CLASS :: CMBATCH_STARTUP

    class CMBATCH_STARTUP
    {
        #region Variables
        internal Application App;
        
        
        #endregion Variables


        #region CONSTRUCTOR METHOD

        internal CMBATCH_STARTUP(Application app)
		{
			this.App = app;
        }
        #endregion



		#region METHOD :: ReceivedMessage

		internal void ReceivedMessage()
		{
			try
			{
				App.reportdoc = null;
				// The folder path is joined by plain concatenation, so it must already end with a
				// separator.
				string process_document_path = App.HostTempFolderPath + "ProcessDocument.xml";
				App.process_document = APP.Documents.ProcessingInstructions.Document.CreateFromFile(process_document_path);
				if (App.process_document == null)
				{
					App.WriteToLog(".. second process launched but unable to load process xml document '" + process_document_path + "'");
					App.WriteToLog("");

					App.SendMessage("SendMicroStationKeyin:DRALELIN BATCH EXIT");
					return;
				}

				App.WriteToLog(".. second process launched and process xml document opened");
				App.WriteToLog("");

				if (App.process_document.FileOperations.Count <= 0)
				{
					App.reportdoc = new APP.Documents.DesignFilesReport.Document();
				}
				else
				{
					string instruction_xml = App.Process.GetInstructionsNodeXml(App.process_document);
					App.WriteToLog("[INSTRUCTIONS NODE XML]");
					App.WriteToLog(instruction_xml);
					App.WriteToLog("");

					string ms_rfdir_value = App.SendMessage("ExpandConfigValue:MS_RFDIR");
					App.WriteToLog("[MS_RFDIR]");
					App.WriteToLog(ms_rfdir_value);
					App.WriteToLog("");
				}
			}
			catch { }

			// Also reached after any exception, because the catch swallows it, so a failure while
			// loading or logging still sends BATCH NEXT.
			App.SendMessage("SendMicroStationKeyin:DRALELIN BATCH NEXT");
		}
		#endregion // METHOD :: ReceivedMessage
	}

    #endregion // CLASS :: CMBATCH_STARTUP
}
