/*
 * Handles the per-file batch message. In report mode, it asks the host for the current file's
 * path, format and info XML, deserializes the info into a DesignFile and adds it to the report.
 * Otherwise, it applies the processing document's file operations to the current file. In every
 * case it finishes by sending the CADMANAGE BATCH NEXT keyin.
 */
namespace APP.Methods._Process
{
    using System;
    using System.IO;

    using APP;
    using BRIVABEX.Messaging;



    using APP.Documents.DesignFilesReport.DesignFiles;

    internal class CMBATCH_PROCESS
    {
        internal Application App;

        internal CMBATCH_PROCESS(Application app)
        {
            this.App = app;
        }

        internal void ReceivedMessage()
        {
            try
            {
                if (this.App.reportdoc != null)
                {
                    string fullpath = this.App.SendMessage("GetDesignFileFullPath");
                    string fileformat = this.App.SendMessage("GetDesignFileFormat");

                    this.App.WriteToLog(".. Process current design file: [" + fileformat + "] " + fullpath);

                    DesignFile dfile = null;

                    string xml = this.App.SendMessage("GetDesignFileInfo");

                    // Malformed info XML leaves dfile null, so the file is logged but not added to
                    // the report.
                    try
                    {
                        dfile = DesignFile.Create(xml);
                        dfile.FileFormat = fileformat;
                    }
                    catch { }

                    this.App.WriteToLog(".. .. Append report info");  
                    if (dfile != null)
                    {
                        this.App.reportdoc.AddFile(dfile);
                    }

                    // Jumps to the outer catch, so report mode skips the file-operation step and
                    // goes straight to the NEXT keyin.
                    throw new Exception();
                }

                if (this.App.process_document != null)
                {
                    if (this.App.process_document.FileOperations.Count > 0)
                    {
                        this.App.Process.ModifyCurrentDesignFile(this.App.process_document);
                    }
                }
            }
            catch { }

            this.App.SendMessage("SendMicroStationKeyin:CADMANAGE BATCH NEXT");
        }
    }
}
