/*
 * Builds an index XML for one design file in a batch run and then ends the host application.
 * Create prepares the temp folder, project paths and startup log, picks the index path, opens a
 * temporary design file and then the real one, hands it to the batch startup and process objects
 * and saves App.Index.IndexXmlDoc. A copy of that document goes into SingleDesignFileIndexLog.xml
 * in the log folder. ProcessingFinished logs and exits after success or any exception, but when
 * opening either design file fails, a message box is shown and Create returns first.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.Methods._Process
{
    internal class SingleDesignFileIndex
    {
        internal Application App;
        internal string DgnFilePath = "";
        internal string IndexFilePath = "";
        /// <summary>
        /// Entry node created in Create; every later log call in this class writes under it.
        /// </summary>
        internal XmlNode LogNode;
        internal Timer OpenTempDgnTimer;
        internal Timer OpenDgnTimer;
        internal int FailCount = 0;

        internal SingleDesignFileIndex(Application app)
        {
            this.App = app;
        }   //  SheetInfo application object

        internal void Create(string dgn_path)
        {
            try
            {
                //  prepare
                this.DgnFilePath = dgn_path;
                this.App.InitializeTempFolderForSingleDesignFileIndex();  //  does not attempt to clear drawing library
                this.App.SheetInfo.SetProjectPaths(this.DgnFilePath);
                this.App.CreateStartupLog();
                this.LogNode = this.App.AppendLogEntryNode("CreateSingleDesignFileIndex", true);

                //  check the file
                if (!File.Exists(this.DgnFilePath))
                {
                    throw new Exception("Design file not found: " + this.DgnFilePath);
                }

                //  get the index file path
                this.IndexFilePath = this.App.SendMessage("GetOnLoadParameter");
                this.IndexFilePath = this.IndexFilePath.Trim();
                if (this.IndexFilePath == "")
                {
                    this.IndexFilePath = this.DgnFilePath + ".xml";
                }

                //  delete any existing index file
                if (File.Exists(this.IndexFilePath))
                {
                    this.App.AppendLogEntry(this.LogNode, "Delete existing index file.", this.IndexFilePath);
                    File.Delete(this.IndexFilePath);
                }

                //  create temporary file and open it
                if (!this.App.CreateTemporaryDesignFile(this.LogNode))
                {
                    throw new Exception("Unable to create temporary design file.");
                }
                // The temporary file is opened before the real one; if either open fails, the
                // message box is shown and the method returns without reaching ProcessingFinished.
                if (!this.App.OpenDesignFile(this.App.TempDgnFilePath, true))
                {
                    MessageBox.Show("Unable to open temporary design file: \n" + this.App.TempDgnFilePath);
                    return;
                }
                this.App.AppendLogEntry(this.LogNode, "Opened temporary design file.");

                //  load fdotconfig
                string error_message = this.App.SendMessage("LoadPeltelinConfig:" + DgnFilePath);
                // An empty reply means the config loaded; on failure the reply is logged and
                // processing continues.
                if ((error_message == ""))
                {
                    this.App.AppendLogEntry(this.LogNode, "Loaded PeltelinConfig.");
                }
                else
                {
                    this.App.AppendLogEntry(this.LogNode, "Unable to load PeltelinConfig.", error_message);
                }

                //  initialize batch startup for a single file index
                this.App.Process.CMBATCH_STARTUP.Initialize("single", this.IndexFilePath, this.DgnFilePath);

                this.App.AppendLogEntry(this.LogNode, "Process design file.", DgnFilePath);
                //  open the design file
                if (!this.App.OpenDesignFile(DgnFilePath, true))
                {
                    MessageBox.Show("Unable to open design file: \n" + DgnFilePath);
                    return;
                }
                this.App.Process.CMBATCH_PROCESS.EnteredNewDesignFile(DgnFilePath);

                //  read the project primary component
                if (File.Exists(this.App.ProjectIndexPath))
                {
                    this.App.AppendLogEntry(this.LogNode, "Load project index to extract primary component.", this.App.ProjectIndexPath);
                    int project_primary_component = this.App.Index.PrimaryComponents.DeterminePrimaryComponent(this.App.ProjectIndexPath);
                    this.App.Index.PrimaryComponents.ApplyPrimaryComponent(this.App.Index.IndexXmlDoc, project_primary_component);
                }

                //  save
                this.App.AppendLogEntry(this.LogNode, "Save single design file index.", this.App.Index.IndexFullPath);
                this.App.Index.IndexXmlDoc.Save(this.App.Index.IndexFullPath);

                //  log
                this.App.AppendLogEntry(this.LogNode, "Create SingleDesignFileIndexLog.xml.");
                this.CreateSingleDesignFileIndexLog();

            }
            catch (System.Exception ex_)
            {
                // Any exception is logged under LogNode and then falls through to
                // ProcessingFinished, so the process still exits.
                this.App.AppendLogEntry(this.LogNode, "Exception occurred.  " + ex_.Message);
            }

            this.ProcessingFinished();

        }

        private void ProcessingFinished()
        {
            //  log
            this.App.AppendLogEntry(this.LogNode, "Finished.  End process.");

            //  exit MicroStation
            this.App.ExitMicroStation();

        }

        /// <summary>
        /// Fills an embedded template: create_time in general date format, the current design file
        /// path, the index path, and the whole index content copied inside the Index element.
        /// </summary>
        private void CreateSingleDesignFileIndexLog()
        {

            //  create directory if needed
            try
            {
                // Errors here are ignored; if the folder is still missing, Save at the end throws
                // and Create's catch logs it.
                Directory.CreateDirectory(this.App.LogFolderPath);
            }
            catch
            {
            }

            //  load template from embedded resources
            string startup = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.Logging.SingleDesignFileIndexLog.xml");

            //  set filepath
            string xml_path = this.App.LogFolderPath + "SingleDesignFileIndexLog.xml";

            //  create xml document from resource
            XmlDocument xml_doc = new XmlDocument();
            xml_doc.LoadXml(startup);
            XmlHelper.SetAttributeValue(xml_doc, "/SingleDesignFileIndexLog", "create_time", DateTime.Now.ToString("G"));

            //  add dgn file
            string xpath = "/SingleDesignFileIndexLog/DgnPath";
            string value = this.App.SendMessage("GetCurrentDesignFilePath");
            XmlHelper.SetInnerText(xml_doc, xpath, value);

            //  add index path
            xpath = "/SingleDesignFileIndexLog/Index";
            XmlHelper.SetAttributeValue(xml_doc, xpath, "path", this.App.Index.IndexFullPath);

            //  add index
            xpath = "/SingleDesignFileIndexLog/Index";
            XmlNode index_node = xml_doc.SelectSingleNode(xpath);
            // Setting InnerXml replaces the Index element's children only, so the path attribute
            // set above is kept.
            index_node.InnerXml = this.App.Index.IndexXmlDoc.InnerXml;

            //  save xml
            xml_doc.Save(xml_path);

        }

    }   //  class

}   //  namespace
