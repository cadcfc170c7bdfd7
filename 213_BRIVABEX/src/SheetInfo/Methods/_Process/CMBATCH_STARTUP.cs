/*
 * Prepares the sheet index when a batch run opens a new drawing. ReceivedMessage marks the process
 * as batch-launched and runs either a settings-only setup or the full Initialize. It then asks the
 * host for the next file, unless a non-landscape failure makes it send the batch exit keyin
 * instead. Initialize reads the batch process document, moves the current index aside to a temp
 * copy and loads a fresh template at the same path. When the copy loads, CreateProjectIndex checks
 * each drawing in the batch list file against it. Unchanged drawings get their saved DgnMetadata
 * node copied into the new index, while modified or unmatched ones get a blank node and are
 * written back to the list for processing.
 */
using System;
using System.IO;
using System.Xml;
using BRIVABEX.SheetInfo;
using BRIVABEX.Helpers;
using System.Collections;
using System.Windows.Forms;


namespace BRIVABEX.SheetInfo.Methods._Process
{
    /// <summary>
    /// Holds one startup's state: the command and paths read from the process document, plus the
    /// ModifiedFiles and FilesToProcess lists that GetModifiedFiles and CreateProjectIndex fill
    /// before the list file is rewritten.
    /// </summary>
    internal class CMBATCH_STARTUP
    {
        #region Public methods...

        internal CMBATCH_STARTUP(BRIVABEX.Application app)
        {
            App = app;
        }

        /// <summary>
        /// Entry point for the batch startup message. An exception from Initialize ends the batch
        /// with the EXIT keyin and skips NEXT. In landscape mode no exception reaches here, because
        /// InitializeForLandscape catches its own, so NEXT is always sent.
        /// </summary>
        internal void ReceivedMessage()
        {
            try 
            {
                // Set before Initialize runs, because Initialize only reuses the saved index when
                // this flag is true.
                App.Process.LaunchedFromCMBatch = true;

                if ( App.Process.StartedByLandscape )
                {
                    InitializeForLandscape();
                }
                else
                {
                    Initialize();
                }
            }
            catch  
            {
                if (!App.Process.StartedByLandscape)
                {
                    //there was a problem, exit the batch process.
                    App.SendMessage("SendKeyin:CADMANAGE BATCH EXIT");
                    return;
                }
            }
            
            //request next file in the list
            App.SendMessage("SendKeyin:CADMANAGE BATCH NEXT");
        }

        /// <summary>
        /// Landscape starts only reload the settings document; a load failure is ignored so the
        /// caller still requests the next file.
        /// </summary>
        internal void InitializeForLandscape()
        {
            try
            {
                App.Settings.LoadSettingsDocument();
            }
            catch { }
        }

        /// <summary>
        /// Order matters: LoadProcessDocument fills IndexPath, IndexType and TestDgnPath, which
        /// every later step reads, and TempIndexPath must be set before the current index is copied
        /// into it.
        /// </summary>
        internal void Initialize()
        {
            //get the process document if it exists.
            LoadProcessDocument();
            // Runs before CreateProjectIndex reads the list file, so an existing test drawing
            // replaces the whole list with that one path.
            SetTestIndexOverride();
            App.SheetInfo.SetProjectPaths(this.IndexPath);

            //update projectroot node in index if batch index
            this.UpdateProjectRoot(this.IndexPath);

            //if the temp index exists, delete it
            try
            {
                // The folder path is concatenated directly with the file name, so it must already
                // end with a separator; the same holds for CMBatchTempFolderPath below.
                this.TempIndexPath = App.HostTempFolderPath + "index.xml";
                if (File.Exists(this.TempIndexPath))
                {
                    File.Delete(this.TempIndexPath);
                }
            }
            catch { }
            //Get the current DGN file...
            string current_dgn_path = App.SendMessage("GetCurrentDesignFilePath");

            //add logging
            XmlNode logNode = App.AppendLogEntryNode("CMBATCH-STARTUP", true);
            App.AppendLogEntry(logNode, "DgnPath=" + current_dgn_path);
            App.AppendLogEntry(logNode, "IndexPath=" + IndexPath);
            App.AppendLogEntry(logNode, "TestDgnPath=" + TestDgnPath);
            App.AppendLogEntry(logNode, "ProjectFolderPath=" + App.ProjectFolderPath);
            App.AppendLogEntry(logNode, "ProjectIndexPath=" + App.ProjectIndexPath);
            App.AppendLogEntry(logNode, "ComponentFolderName=" + App.ComponentFolderName);
            App.AppendLogEntry(logNode, "ComponentIndexPath=" + App.ComponentIndexPath);

            //make a copy of the existing index
            try
            {
                // The current index is moved aside by copy then delete, so the template load below
                // starts a fresh file at IndexPath while the old content stays readable at
                // TempIndexPath. If the move fails, the user is told and the thrown exception
                // makes ReceivedMessage send the batch EXIT keyin.
                if (File.Exists(this.IndexPath))
                {
                    File.Copy(this.IndexPath, this.TempIndexPath, true);
                    File.Delete(this.IndexPath);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to move file: " + IndexPath + "\n\n" + ex.Message);
                throw new Exception();
            }

            //delete the error xml file if it exists
            try
            {
                // The error file sits beside the index, its name formed by ReplaceExtension from
                // IndexPath with the _error.xml ending.
                string error_xml_file = FileSystemHelper.ReplaceExtension(this.IndexPath, "_error.xml");
                if (System.IO.File.Exists(error_xml_file))
                {
                    System.IO.File.Delete(error_xml_file);
                }
            }
            catch { }

            //load the index template
            App.Index.Build.LoadFromTemplate(IndexType);
            // The path is set after the template load so that the saves in AddToFilesToProcess and
            // CopyExistingNode write the new index back to the original IndexPath.
            App.Index.IndexFullPath = IndexPath;

            //get index's directory info.
            FileInfo fi = new FileInfo(App.Index.IndexFullPath);
            IndexDirectory = fi.Directory;

            //use existing index node?
            App.Index.SavedIndexXmlDoc = null;
            // Both reuse values start cleared; they are only set when the moved copy loads as XML
            // and the run came from the batch.
            App.Process.UseExistingIndex = false;

            if (File.Exists(TempIndexPath))
            {
                try
                {
                    App.Index.SavedIndexXmlDoc = new XmlDocument();
                    // A null XmlResolver stops the loader from fetching external DTDs or entities.
                    App.Index.SavedIndexXmlDoc.XmlResolver = null;
                    App.Index.SavedIndexXmlDoc.Load(TempIndexPath);
                    if (App.Process.LaunchedFromCMBatch)
                    {
                        App.Process.UseExistingIndex = true;
                        App.AppendLogEntry(logNode, "UseExistingIndex=" + App.Process.UseExistingIndex.ToString());
                        // CreateProjectIndex relies on SavedIndexXmlDoc being loaded here, since
                        // GetModifiedFiles and CopyExistingNode query it.
                        CreateProjectIndex();
                    }
                }
                catch
                {
                    // Any failure in loading or rebuilding falls back to a fresh index: the saved
                    // document is dropped and reuse is logged as False.
                    App.Index.SavedIndexXmlDoc = null;
                    App.Process.UseExistingIndex = false;
                    App.AppendLogEntry(logNode, "UseExistingIndex=" + App.Process.UseExistingIndex.ToString());
                }
                
            }
        }

        /// <summary>
        /// Sets up an index from values given by the caller instead of the process document. It
        /// neither moves nor reuses an existing index, and a failing error-file delete is not
        /// caught here.
        /// </summary>
        internal void Initialize(string index_type, string index_path, string dgn_path)
        {
            IndexType = index_type;
            IndexPath = index_path;
            // Project paths come from the drawing path here, whereas the batch Initialize passes
            // the index path.
            App.SheetInfo.SetProjectPaths(dgn_path);

            //delete the error xml file if it exists
            string error_xml_file = FileSystemHelper.ReplaceExtension(this.IndexPath, "_error.xml");
            if (File.Exists(error_xml_file))
            {
                System.IO.File.Delete(error_xml_file);
            }

            //load the index template
            App.Index.Build.LoadFromTemplate(IndexType);
            App.Index.IndexFullPath = IndexPath;

            //get index's directory info.
            FileInfo fi = new FileInfo(App.Index.IndexFullPath);
            IndexDirectory = fi.Directory;

            //use existing index node?
            App.Index.SavedIndexXmlDoc = null;
            App.Process.UseExistingIndex = false;
        }

        /// <summary>
        /// Sets ProjectRoot under every DgnMetadata FileLocation to the current project folder and
        /// saves the file in place. Nodes later copied from the moved-aside copy therefore carry
        /// the current folder. A missing or unreadable index is ignored.
        /// </summary>
        internal void UpdateProjectRoot(string index_path)
        {
            try
            {
                XmlDocument doc = new XmlDocument();
                doc.XmlResolver = null;
                doc.Load(index_path);
                if (doc == null) { return; }

                string xpath = "/KeySheetFiles/DgnMetadata";
                XmlNodeList ndl_dgn_metadata = doc.SelectNodes(xpath);
                foreach (XmlNode nd_dgn_metadata in ndl_dgn_metadata)
                {
                    XmlHelper.SetInnerText(nd_dgn_metadata, "./FileLocation/ProjectRoot", App.ProjectFolderPath);
                }
                doc.Save(index_path);
            }
            catch { }
        }

        /// <summary>
        /// Reads the batch command file from the host temp folder. When it is absent,
        /// ProcessDocPath becomes empty and the other fields keep their values, which are empty on
        /// a new instance.
        /// </summary>
        internal void LoadProcessDocument()
        {
            this.ProcessDocPath = App.HostTempFolderPath + "SheetInfo_BatchProcess.xml";
            if (!File.Exists(ProcessDocPath))
            {
                this.ProcessDocPath = "";
                return;
            }

            App.AppendLogEntry(App.Process.LogNode, "Received batch startup message.  Load process document...", this.ProcessDocPath);
            ProcessDoc = new XmlDocument();
            ProcessDoc.XmlResolver = null;
            ProcessDoc.Load(ProcessDocPath);

            string xpath = "/BatchProcessDocument/Command";
            // Parameter1 to Parameter3 map by position to index type, index path and test drawing
            // path; Command is later compared against Process_Renumbering.
            this.Command = XmlHelper.GetInnerText(this.ProcessDoc, xpath);


            xpath = "/BatchProcessDocument/Parameter1";
            this.IndexType = XmlHelper.GetInnerText(this.ProcessDoc, xpath);

            xpath = "/BatchProcessDocument/Parameter2";
            this.IndexPath = XmlHelper.GetInnerText(this.ProcessDoc, xpath);

            xpath = "/BatchProcessDocument/Parameter3";
            this.TestDgnPath = XmlHelper.GetInnerText(this.ProcessDoc, xpath);
            App.AppendLogEntry(App.Process.LogNode, "Command parameters loaded.",
               "Command=" + this.Command, "IndexType=" + this.IndexType, "IndexPath=" + this.IndexPath);
            
        }

        /// <summary>
        /// A non-blank test drawing path that exists overwrites the batch list file with just that
        /// path, so only that drawing is processed; otherwise the list is untouched.
        /// </summary>
        internal void SetTestIndexOverride()
        {
            if (this.TestDgnPath.Trim() == "")
            {
                return;
            }

            if (!File.Exists(this.TestDgnPath))
            {
                return;
            }
            string txt_filepath = App.CMBatchTempFolderPath + "BRIVABEX.Batch.FileList.txt";
            FileInfo fi = new FileInfo(txt_filepath);
            StreamWriter sw = fi.CreateText();
            sw.WriteLine(this.TestDgnPath);
            sw.Flush();
            sw.Close();
            sw = null;
            fi = null;
            return;
        }

        /// <summary>
        /// Example: with list lines A, B and C, where A changed and C has no saved node, A and C
        /// get blank nodes and stay in the list. B's saved node is copied and B drops out of the
        /// rewritten file.
        /// </summary>
        internal void CreateProjectIndex()
        {
            FileInfo fi = null;
            StreamReader sr = null;
            string txt_filepath = App.CMBatchTempFolderPath + "BRIVABEX.Batch.FileList.txt";
            try
            {
                #region Open text file & prep array lists...

                // Without the moved-aside index there is nothing to reuse, so the list file is
                // left as it is.
                if (!File.Exists(this.TempIndexPath))
                {
                    return;
                }

                // Created before the loop because AddToFilesToProcess checks it for duplicates.
                this.FilesToProcess = new System.Collections.ArrayList();
                this.GetModifiedFiles();

                if (!File.Exists(txt_filepath))
                {
                    return;
                }

                fi = new FileInfo(txt_filepath);
                sr = fi.OpenText();

                #endregion
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
                return;
            }

            while (sr.Peek() >= 0)
            {
                try
                {
                    string s = sr.ReadLine();
                    // A blank line stops reading, so any entries after it are left out of the
                    // rewritten list.
                    if (s == null || s == "") break;

                    //does the path exist?
                    if (!File.Exists(s))
                    {
                        // Missing drawings are never queued, so they also vanish from the
                        // rewritten list.
                        continue;
                    }

                    //is it modified?  If it is, don't copy the existing node.
                    if (this.InModifiedFiles(s)) 
                    {
                        // Modified drawings skip the copy so their metadata is rebuilt from a
                        // blank node.
                        this.AddToFilesToProcess(s);
                        continue;
                    }


                    //if an existing index node exists, use it as-is.
                    if (!this.CopyExistingNode(s))
                    {
                        // No saved node matched the relative path, so the drawing is queued with a
                        // blank node.
                        this.AddToFilesToProcess(s);
                    }
                }
                catch { }
            }

            //close the file read stream.
            sr.Close();


            //  Renumbering file needs all files for renumbering process, so initialize before SaveFilesToProcess
            // TFS 25275
            if(Command == "Process_Renumbering")                
            {
                App.Process.Renumbering.Initialize(); 
            }

            // Overwrites the original list with only the queued drawings, in the order they were
            // read.
            this.SaveFilesToProcess(txt_filepath);
        }

        /// <summary>
        /// Walks every DgnMetadata node of the saved index and records the absolute path of each
        /// one IsFileModified flags; the list is recreated on each call.
        /// </summary>
        internal void GetModifiedFiles()
        {
            this.ModifiedFiles = new System.Collections.ArrayList();
            //read through the files to process and see if they have been updated for
            //using existing nodes.
            string xpath = "/KeySheetFiles/DgnMetadata";
            XmlNodeList ndl = this.App.Index.SavedIndexXmlDoc.SelectNodes(xpath);
            string filepath = "";
            foreach (XmlNode dgn_node in ndl)
            {
                filepath = "";
                //if the dgn file or any of its reference files have changed, track it.
                if (this.IsFileModified(dgn_node, out filepath))
                {
                    this.AddToModifiedFiles(filepath);
                    continue;
                }
            }

        }

        internal bool IsFileModified(XmlNode dgn_node)
        {
            string filepath = "";
            return this.IsFileModified(dgn_node, out filepath);
        }

        /// <summary>
        /// Each throw is an early exit: b is set to the answer, the catch swallows the exception
        /// and b is returned. The result is true when the node stamp is empty or differs from the
        /// file, or when a checked reference stamp differs. It is false when the drawing is missing
        /// or everything matches. An unexpected helper error returns true, so that drawing is
        /// reprocessed.
        /// </summary>
        internal bool IsFileModified(XmlNode dgn_node, out string dgn_path)
        {
            bool b = true;
            dgn_path = "";
            try
            {
                if (dgn_node == null)
                {
                    b = true;
                    throw new Exception();
                }

                //A missing dgn path is not reported as modified.
                string dgn_relpath = XmlHelper.GetInnerText(dgn_node, "./FileLocation/FilePath");
                dgn_path = App.GetAbsolutePath(App.ProjectFolderPath, dgn_relpath);
                // A drawing that no longer exists counts as unmodified; CreateProjectIndex skips
                // missing paths anyway.
                if (!File.Exists(dgn_path))
                {
                    b = false;
                    throw new Exception();
                }

                //Don't use an existing node if the file stamps don't match
                string dgn_stamp = XmlHelper.GetAttributeValue(dgn_node, "stamp");

                if (dgn_stamp == "")
                {
                    b = true;
                    throw new Exception();
                }

                string actual_stamp = App.GetFileStamp(dgn_path);
                if (actual_stamp != dgn_stamp)
                {
                    b = true;
                    throw new Exception();
                }


                //Don't use an existing node if the reference file attributes are missing or stamps changed
                XmlNodeList ndl = dgn_node.SelectNodes("./Models/Model/ReferenceFiles/ReferenceFile");
                string ref_rel_path = "", ref_stamp = "";
                bool ref_display = false, ref_locate = false;
                foreach (XmlNode nd_ref in ndl)
                {
                    ref_rel_path = XmlHelper.GetAttributeValue(nd_ref, "display");
                    if (ref_rel_path == "") 
                    {
                        b = true;
                        throw new Exception();
                    }

                    //check for updates to stamp or path
                    ref_rel_path = nd_ref.InnerText;
                    ref_stamp = XmlHelper.GetAttributeValue(nd_ref, "stamp");
                    ref_display = XmlHelper.GetAttributeValueAsBool(nd_ref, "display", true);
                    ref_locate = XmlHelper.GetAttributeValueAsBool(nd_ref, "locate", true);


                    // Only references with both display and locate on are stamp-checked; any other
                    // reference cannot mark the drawing modified.
                    if (ref_display) //attached with display on
                    {
                        if (ref_locate)
                        {
                            // Reference paths resolve against the project folder, the same way as
                            // the drawing path.
                            string ref_path = App.GetAbsolutePath(App.ProjectFolderPath, ref_rel_path);
                            string actual_ref_stamp = App.GetFileStamp(ref_path);
                            if (actual_ref_stamp != ref_stamp)
                            {
                                b = true;
                                throw new Exception();
                            }
                        }
                    }
                }
                b = false;
            }
            catch { }
            return b;
        }

        /// <summary>
        /// Matching ignores case and surrounding whitespace, so " A.DGN" and "a.dgn" count as the
        /// same entry.
        /// </summary>
        private bool InFilesToProcess(string dgn_filepath)
        {
            dgn_filepath = dgn_filepath.Trim().ToLower();
            foreach (object o in this.FilesToProcess)
            {
                string s = (string)o;
                s = s.Trim().ToLower();
                if (s == dgn_filepath) { return true; }
            }
            return false;
        }

        /// <summary>
        /// Appends a blank DgnMetadata node holding the relative path and saves the index at once,
        /// so the file on disk holds every node added so far; duplicate paths are ignored.
        /// </summary>
        internal void AddToFilesToProcess(string dgn_path)
        {
            if (this.InFilesToProcess(dgn_path)) { return; }

            //Add an empty dgnmetadata node with a filepath node to the index.
            string dgn_relpath = App.GetRelativePath(App.ProjectFolderPath, dgn_path);
            App.Index.Build.AppendBlankDgnMetadataNode(dgn_relpath);
            App.Index.IndexXmlDoc.Save(App.Index.IndexFullPath);
            this.FilesToProcess.Add(dgn_path);
        }

        /// <summary>
        /// Looks up the saved FilePath whose text equals the relative path regardless of letter
        /// case and appends its DgnMetadata node to the new index; returns false when nothing
        /// matches.
        /// </summary>
        private bool CopyExistingNode(string dgn_path)
        {
            //Add a dgnmetadata element (with children) from the last index.
            string dgn_relpath = App.GetRelativePath(App.ProjectFolderPath, dgn_path);
            string xpath = "/KeySheetFiles/DgnMetadata/FileLocation/FilePath";
            xpath += "[translate(., 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz') = ";
            // translate lowers only A to Z on the element side, and the relative path is lowered
            // before CleanXpath turns it into the compared literal.
            xpath += XmlHelper.CleanXpath(dgn_relpath.ToLower()) + "]";
            XmlNode ndDgnPath = this.App.Index.SavedIndexXmlDoc.SelectSingleNode(xpath);
            if (ndDgnPath == null) { return false; }

            // FilePath sits under FileLocation under DgnMetadata, so two ParentNode steps reach
            // the whole drawing entry.
            XmlNode ndDgnMetadata = ndDgnPath.ParentNode.ParentNode;
            App.Index.Build.AppendDgnMetadataNode(ndDgnMetadata);
            App.Index.IndexXmlDoc.Save(App.Index.IndexFullPath);
            return true; 
        }

        /// <summary>
        /// Overwrites the list file with one path per line.
        /// </summary>
        private void SaveFilesToProcess(string txt_filepath)
        {
            FileInfo fi = new FileInfo(txt_filepath);
            StreamWriter sw = fi.CreateText();
            foreach (object o in this.FilesToProcess)
            {
                sw.WriteLine(o.ToString());
            }
            sw.Flush();
            sw.Close();
            sw = null;
            fi = null;
        }

        // Returns true if the drawing in modified files list - want to make sure the metadata is updated - TFS 32128
        private bool InModifiedFiles(string dgn_filepath)           
        {
            dgn_filepath = dgn_filepath.Trim().ToLower();
            foreach (object o in this.ModifiedFiles)
            {
                string s = (string)o;
                s = s.Trim().ToLower();
                if (s == dgn_filepath) { return true; }
            }
            return false;
        }
            
        /// <summary>
        /// Keeps the list free of duplicates, compared without regard to case or surrounding
        /// whitespace.
        /// </summary>
        internal void AddToModifiedFiles(string dgn_filepath)
        {
            if (!this.InModifiedFiles(dgn_filepath))
            {
                this.ModifiedFiles.Add(dgn_filepath);
            }
        }

        #endregion

        #region Fields, methods, & properties...
        /// <summary>
        /// Shared application object through which all index, settings, logging and host messaging
        /// goes.
        /// </summary>
        internal BRIVABEX.Application App;
        internal XmlDocument ProcessDoc;
        private System.IO.DirectoryInfo IndexDirectory;
        /// <summary>
        /// Absolute paths of drawings whose saved node is out of date; rebuilt by GetModifiedFiles.
        /// </summary>
        private ArrayList ModifiedFiles;
        /// <summary>
        /// Drawings queued for processing and written back to the list file; created in
        /// CreateProjectIndex.
        /// </summary>
        private ArrayList FilesToProcess;

        internal string ProcessDocPath = "";
        internal string Command = "";
        internal string IndexType = "";
        internal string IndexPath = "";
        internal string TestDgnPath = "";
        /// <summary>
        /// Location of the moved-aside previous index, set by Initialize before the move.
        /// </summary>
        internal string TempIndexPath = "";
        #endregion
    }
}
