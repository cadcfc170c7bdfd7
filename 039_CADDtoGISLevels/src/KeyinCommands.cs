/*
 * Exports, for selected sheet models, the levels whose graphical elements are visible and plotted,
 * as CSV rows of level name, design file path relative to a base folder, and model name. The COM
 * batch command shows FormMain, opens each chosen design file read-only when it is not already
 * active, activates the named model and calls ScanActiveModel. ScanModel runs the same scan on the
 * current model. ScanActiveModel relies on LoadAllElements and GetModelElements to gather
 * graphical elements from the active model and, recursively, its displayed attachments. DialogNET
 * instead loads each sheet through DgnPlatform and passes it to DotNetMethod.ProcessModel, and
 * both batch commands show per-sheet failures in FormErrors after the run.
 */
using Bentley.DgnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using GISSheetInfo;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;
using static Bentley.MstnPlatformNET.InteropServices.Utilities;


namespace CADDtoGISLevels
{
    /// <summary>
    /// The public methods taking a String unparsed argument ignore that argument.
    /// </summary>
    class KeyinCommands
    {
        
        /// <summary>
        /// Batch pass using the DgnPlatform API: each sheet's file is loaded through a DgnDocument
        /// and DgnFileOwner, the sheet's model is found by name and loaded as a root model, and the
        /// file and model go to DotNetMethod.ProcessModel. An exception for one sheet becomes an
        /// ErrorMessage and the loop moves on to the next sheet.
        /// </summary>
        public static void DialogNET(String unparsed)
        {
            FormMain form = new FormMain();
            List<GISSheetInfo.GISSheetInfo> sheetsToProcess = new List<GISSheetInfo.GISSheetInfo>();
            List<ErrorMessage> errorsFound = new List<ErrorMessage>();
            List<Bentley.DgnPlatformNET.Elements.Element> enabledLevelNamesElements = new List<Bentley.DgnPlatformNET.Elements.Element>();

            System.Windows.Forms.DialogResult res;
            string currentFile = Session.Instance.GetActiveDgnFile().GetFileName();
            res = form.ShowDialog();
            if (res == System.Windows.Forms.DialogResult.OK)
            {
                sheetsToProcess = form.sheetsToProcess;

                string lastFileName = String.Empty;
                int ctr = 1;
                if(sheetsToProcess.Count > 0)
                {

                    try 
                    {
                        DgnFile dgnFile = null;
                        DgnDocument dgnDocument = null;
                        DgnFileOwner dgnFileOwner = null;

                        foreach (GISSheetInfo.GISSheetInfo info in sheetsToProcess)
                        {
                            // The path is built by plain concatenation, so info.fileName must
                            // already end with a separator for this to form a valid path.
                            String fileName = info.fileName + info.shortFilename;
                            try
                            {
                            if (lastFileName != fileName)
                            {
                                // Release the previous file's document and owner before opening
                                // another one, then clear all three references so the null checks
                                // here and after the loop see only the file currently open.
                                if(dgnDocument != null)
                                    dgnDocument.Dispose();
                                if(dgnFileOwner != null)
                                    dgnFileOwner.Dispose();
                                dgnFile = null;
                                dgnDocument = null;
                                dgnFileOwner = null;

                                // When the file does not exist, dgnFile stays null, so
                                // FindModelIdByName below throws and the sheet is recorded
                                // as an error.
                                if (System.IO.File.Exists(fileName))
                                {
                                    dgnDocument = DgnDocument.CreateForLocalFile(fileName);
                                    // Opened in PreferablyReadWrite mode; LoadDgnFile reads the
                                    // file content before the model lookup below.
                                    dgnFileOwner = DgnFile.Create(dgnDocument, DgnFileOpenMode.PreferablyReadWrite);
                                    StatusInt fileStatus;
                                    dgnFileOwner.DgnFile.LoadDgnFile(out fileStatus);
                                    DgnFile df = dgnFileOwner.DgnFile;

                                    dgnFile = df;
                                }
                            }

                            // The model is looked up by the sheet's model name; if it cannot be
                            // loaded, the null model below skips the sheet without an error entry
                            // and without advancing the counter.
                            ModelId mid = dgnFile.FindModelIdByName(info.modelName);
                            StatusInt ret;
                            DgnModel model = null;
                            // The loop body ends in break on both paths, so it runs once per
                            // sheet.
                            while (true)
                            {
                                bool bLoad = true;
                                model = dgnFile.LoadRootModelById(out ret, mid);
                                if (model != null)
                                {
                                    System.Diagnostics.Debug.WriteLine(
                                            model.GetDgnFile().GetFileName() +
                                            " : " +
                                            model.ModelName);

                                    // ctr advances only for loaded models, so with 5 sheets the
                                    // messages read Processing sheet 1 of 5 sheets upward,
                                    // numbering loaded models only.
                                    String s = "Processing sheet " + ctr.ToString() + " of " + sheetsToProcess.Count.ToString() + " sheets";
                                    Bentley.MstnPlatformNET.MessageCenter.Instance.ShowMessage(Bentley.MstnPlatformNET.MessageType.Info, s, s, Bentley.MstnPlatformNET.MessageAlert.None);
                                    ctr++;
                                    // ProcessModel receives the open file and the loaded model;
                                    // its returned list replaces enabledLevelNamesElements, so
                                    // only the last sheet's list remains after the loop.
                                    enabledLevelNamesElements = DotNetMethod.ProcessModel(dgnFile, model);
                                }
                                break;
                            }
                            }
                            catch (Exception ex)
                            {
                                // The failure is recorded with the composed path and the sheet's
                                // model name, and processing continues with the next sheet.
                                ErrorMessage error = new ErrorMessage();
                                error.message = ex.Message;
                                error.fileName = fileName;
                                error.modelName = info.modelName;
                                errorsFound.Add(error);
                            }
                        }
                        if (dgnFile != null)
                            dgnDocument.Dispose();
                        if (dgnFileOwner != null)
                            dgnFileOwner.Dispose();
                    }
                    catch (Exception ex)
                    {
                        int debug = 0;

                    }
                    // ctr starts at 1, so ctr - 1 is the number of models loaded: with 5 sheets of
                    // which 2 failed to load, ctr ends at 4 and the message says 3 sheets
                    // processed.
                    String msg = "Processing Complete:  " + (ctr - 1).ToString() + " sheets processed";
                    Bentley.MstnPlatformNET.MessageCenter.Instance.ShowMessage(Bentley.MstnPlatformNET.MessageType.Info, msg, msg, Bentley.MstnPlatformNET.MessageAlert.None);

                } else
                {
                    MessageBox.Show("No files selected to process");
                }


            }
            // Shown on every exit path, including a cancelled form, where errorsFound is still
            // empty.
            MessageBox.Show("Processing Complete");
            if (errorsFound.Count > 0)
            {
                // Each error fills one grid row: column 0 the file path, column 1 the model name,
                // column 2 the exception message.
                FormErrors errors = new FormErrors();
                foreach (ErrorMessage msg in errorsFound)
                {
                    int nIndex = errors.dataGridViewErrors.Rows.Add();
                    errors.dataGridViewErrors.Rows[nIndex].Cells[0].Value = msg.fileName;
                    errors.dataGridViewErrors.Rows[nIndex].Cells[1].Value = msg.modelName;
                    errors.dataGridViewErrors.Rows[nIndex].Cells[2].Value = msg.message;
                }
                errors.ShowDialog();
            }
        }

        /// <summary>
        /// COM batch pass: writes the chosen file names to text files under c:\temp, then for each
        /// sheet opens its design file when needed, activates the named model and writes that
        /// model's level CSV through ScanActiveModel, using the project path from the form as the
        /// base folder.
        /// </summary>
        public static void Dialog(String unparsed)
        {
            FormMain form = new FormMain();
            List<GISSheetInfo.GISSheetInfo> sheetsToProcess = new List<GISSheetInfo.GISSheetInfo>();
            List<ErrorMessage> errorsFound = new List<ErrorMessage>();


            System.Windows.Forms.DialogResult res;
            res = form.ShowDialog();
            if (res == System.Windows.Forms.DialogResult.OK)
            {
                sheetsToProcess = form.sheetsToProcess;

                string lastFileName = String.Empty;
                int ctr = 1;
                if(sheetsToProcess.Count > 0)
                {

                    // CreateDirectory does nothing when c:\temp already exists; filelist.txt is
                    // overwritten on each run.
                    Directory.CreateDirectory(Path.GetFullPath("c:\\temp"));
                    using (StreamWriter outputFile = new StreamWriter("c:\\temp\\filelist.txt"))
                    {
                        foreach (GISSheetInfo.GISSheetInfo info in sheetsToProcess)
                        {
                            // WriteLine adds its own line break after the appended \r\n, so each
                            // file name is followed by an empty line.
                            outputFile.WriteLine(info.fileName + "\r\n");
                        }
                    }


                    foreach (GISSheetInfo.GISSheetInfo info in sheetsToProcess)
                    {
                        // Log of the files being processed
                        string path = @"c:\temp\MyTest.txt";

                        // This text is added only once to the file.
                        if (!File.Exists(path))
                        {
                            // Create a file to write to.
                            using (StreamWriter sw = File.CreateText(path))
                            {
                                sw.WriteLine(info.fileName);
                            }
                        }

                        // This text is always added, making the file longer over time
                        // if it is not deleted.
                        using (StreamWriter sw = File.AppendText(path))
                        {
                            sw.WriteLine(info.fileName);
                        }

                        // The counter advances before the work is attempted, so failed sheets are
                        // counted too; the final message uses sheetsToProcess.Count directly.
                        String s = "Processing sheet " + ctr.ToString() + " of " + sheetsToProcess.Count.ToString() + " sheets";
                        Bentley.MstnPlatformNET.MessageCenter.Instance.ShowMessage(Bentley.MstnPlatformNET.MessageType.Info, s, s, Bentley.MstnPlatformNET.MessageAlert.None);
                        
                        // Here the folder and the short name are joined with a backslash.
                        string fileName = info.fileName + "\\" + info.shortFilename;

                        ctr++;

                        try
                        {

                            // The comparison ignores case, and lastFileName is updated as soon as
                            // a new name is seen, so consecutive sheets from one file do not
                            // reopen it; a file is opened read-only only when it exists and is not
                            // already the active design file.
                            if (fileName.ToLower() != lastFileName.ToLower())
                            {
                                lastFileName = fileName;
                                if (File.Exists(fileName) &&
                                    ComApp.ActiveDesignFile.FullName != fileName)
                                {
                                    ComApp.OpenDesignFile(fileName, true, MsdV7Action.msdV7ActionReadOnly);
                                }
                            }
                            bool bModelPresent = false;
                            // Model names match ignoring case; activating the match makes it
                            // ComApp.ActiveModelReference, which ScanActiveModel reads for its
                            // elements and for the CSV file name.
                            foreach (ModelReference modelRef in ComApp.ActiveDesignFile.Models)
                            {

                                if (modelRef.Name.ToLower() == info.modelName.ToLower())
                                {
                                    bModelPresent = true;
                                    modelRef.Activate();
                                    break;
                                }
                            }

                            if (bModelPresent)
                            {
                                // form.projectPath is the prefix stripped from file paths in the
                                // CSV rows and the folder the CSV is written to.
                                ScanActiveModel(form.projectPath);
                            }
                            else
                            {
                                // A missing model is only reported in a message box and is not
                                // added to errorsFound.
                                MessageBox.Show("File: " + fileName + " Model:" + info.modelName + " not found");
                            }
                        }
                        catch (Exception ex)
                        {
                            ErrorMessage error = new ErrorMessage();
                            error.message = ex.Message;
                            error.fileName = fileName;
                            error.modelName = info.modelName;
                            errorsFound.Add(error);
                        }
                    }
                    String msg = "Processing Complete:  " + sheetsToProcess.Count.ToString() + " sheets processed";
                    Bentley.MstnPlatformNET.MessageCenter.Instance.ShowMessage(Bentley.MstnPlatformNET.MessageType.Info, msg, msg, Bentley.MstnPlatformNET.MessageAlert.None);

                } else
                {
                    MessageBox.Show("No files selected to process");
                }

            }

            MessageBox.Show("Processing Complete");
            if(errorsFound.Count > 0)
            {
                FormErrors errors = new FormErrors();
                foreach (ErrorMessage msg in errorsFound)
                {
                    int nIndex = errors.dataGridViewErrors.Rows.Add();
                    errors.dataGridViewErrors.Rows[nIndex].Cells[0].Value = msg.fileName;
                    errors.dataGridViewErrors.Rows[nIndex].Cells[1].Value = msg.modelName;
                    errors.dataGridViewErrors.Rows[nIndex].Cells[2].Value = msg.message;
                }
                errors.ShowDialog();
            }
        }


        /// <summary>
        /// Scans the current model using its own folder as the base: FullName with Name removed, so
        /// C:\proj\a.dgn gives C:\proj\, rows carry paths relative to that folder and the CSV lands
        /// there or in its _meta_info subfolder.
        /// </summary>
        public static void ScanModel(String unparsed)
        {
            string folderPath = ComApp.ActiveDesignFile.FullName.Replace(ComApp.ActiveDesignFile.Name, "");
            ScanActiveModel(folderPath);
            System.Windows.Forms.MessageBox.Show("Processing Complete");
        }
        /// <summary>
        /// Writes one CSV row per distinct combination of level name, design file path and model
        /// name for graphical elements of the active model and its displayed attachments, keeping
        /// elements whose level is effectively displayed and set to plot and that are not
        /// construction class.
        /// </summary>
        public static void ScanActiveModel(String folderPath)
        {
            Debug.WriteLine("+++++++ Scan Active Model +++++++++++++");
            List<Element> elements = new List<Element>();
            List<String> levelsRequired = new List<String>();
            Dictionary<String, List<ModelObject>> fileList = new Dictionary<String, List<ModelObject>>();

            LoadAllElements(elements);
            DesignFile df = ComApp.ActiveDesignFile;
            ModelReference mr = ComApp.ActiveModelReference;
            // Visibility is judged against view 1 of the active model's design file, also for
            // elements that come from attachments.
            Bentley.Interop.MicroStationDGN.View view = mr.DesignFile.Views[1];


            foreach (Element elm in elements) 
            {
                ModelReference modelRef = elm.ModelReference;
                String modelName = modelRef.Name;
                String designFileName = modelRef.DesignFile.FullName;
                Boolean bVisible = false;
                Boolean bPlot = false;
                Boolean bPointCell = false;
                // The three flags stay false when the element has no level, is not graphical, or a
                // property read throws, which keeps such elements out of the first branch below.
                if (elm.Level != null && elm.IsGraphical)
                {
                    try
                    {
                        bVisible = elm.Level.get_IsEffectivelyDisplayedInView(view);
                    }
                    catch
                    {
                        int debug = 0;
                    }
                    try
                    { bPlot = elm.Level.Plot; }
                    catch
                    {
                        int debug = 0;
                    }
                    try
                    {
                        if (
                            elm.Class == MsdElementClass.msdElementClassConstruction)
                            bPointCell = true;
                    }
                    catch
                    {
                        int debug = 0;
                    }
                }

                try 
                { 
                    if (elm.IsGraphical &&
                        elm.Level != null &&
                        bVisible &&
                        bPlot &&
                        !bPointCell)
                    {
                        string s = elm.ModelReference.DesignFile.FullName;
                        // Row format is level,relative path,model: with folderPath C:\proj\, level
                        // Road in C:\proj\ref\b.dgn, model Default gives Road,ref\b.dgn,Default;
                        // Replace removes every occurrence of folderPath in the path.
                        string ss = elm.Level.Name + "," + elm.ModelReference.DesignFile.FullName.Replace(folderPath, "") + "," + elm.ModelReference.Name;
                        // Contains keeps rows distinct, and the level name _civil_construction is
                        // left out in any letter case.
                        if (!levelsRequired.Contains(ss) && elm.Level.Name.ToLower() != "_civil_construction")
                        {
                            levelsRequired.Add(ss);
                        }
                    }
                    else if (elm.IsCellElement())
                    {
                        CellElement cell = elm.AsCellElement();
                        ElementEnumerator enelm = cell.GetSubElements();
                        while (enelm.MoveNext())
                        {
                            Element e = (Element)enelm.Current;
                            if (e.IsGraphical &&
                                e.Level != null &&
                                e.Level.get_IsEffectivelyDisplayedInView(view) &&
                                e.Level.Plot &&
                                e.Class != MsdElementClass.msdElementClassConstruction)
                            {
                                string ss = e.Level.Name + "," + e.ModelReference.DesignFile.FullName.Replace(folderPath, "") + "," + e.ModelReference.Name;
                                if (!levelsRequired.Contains(ss) && e.Level.Name.ToLower() != "_civil_construction")
                                {
                                    levelsRequired.Add(ss);
                                }
                            }
                        }

                    }
                }
                catch (Exception ex)
                {
                    int x = 0;
                }

            }

            // With no folderPath the CSV goes beside the design file as its full name plus
            // _model.csv, e.g. C:\proj\a.dgn_Default.csv; otherwise it goes in
            // folderPath\_meta_info when that folder exists, else in folderPath, named like
            // a.dgn_Default.csv.
            string fileName = string.Empty;
            if (String.IsNullOrEmpty(folderPath))
            {
                fileName = ComApp.ActiveDesignFile.FullName + "_" + ComApp.ActiveModelReference.Name + ".csv";
            } else
            {
                if (Directory.Exists(folderPath + "\\_meta_info"))
                    fileName = folderPath + "\\_meta_info\\" + ComApp.ActiveDesignFile.Name + "_" + ComApp.ActiveModelReference.Name + ".csv";
                else
                    fileName = folderPath + "\\" + ComApp.ActiveDesignFile.Name + "_" + ComApp.ActiveModelReference.Name + ".csv";
            }
            // StreamWriter overwrites an existing CSV of the same name.
            using (System.IO.StreamWriter file = new System.IO.StreamWriter(fileName))
            {
                foreach (string line in levelsRequired)
                    file.WriteLine(line);
            }
            // Only a run without a folder path opens the CSV with its associated program and shows
            // a completion message here; ScanModel and Dialog show their own.
            if (String.IsNullOrEmpty(folderPath))
            {
                System.Diagnostics.Process.Start(fileName);
                System.Windows.Forms.MessageBox.Show("Processing Complete");
            }

        }

        /// <summary>
        /// Fills the caller's list with the graphical elements of the active model and, through
        /// GetModelElements, of its attachments.
        /// </summary>
        public static void LoadAllElements(List<Bentley.Interop.MicroStationDGN.Element> elements)
        {
            //load all of the graphical elements
            GetModelElements(ComApp.ActiveModelReference, elements); 
        }

        /// <summary>
        /// Depth-first collection: each attachment whose file and model are present and which is
        /// displayed is scanned recursively before the model's own elements, so nested reference
        /// elements precede the host model's; an exception is shown in a message box and the walk
        /// continues with what was collected.
        /// </summary>
        public static void GetModelElements(Bentley.Interop.MicroStationDGN.ModelReference modelReference, List<Element> elements)
        {
            //recurse the xrefs
            System.Diagnostics.Debug.WriteLine("    Get Model Elements");
            foreach (Bentley.Interop.MicroStationDGN.Attachment att in modelReference.Attachments)
            {
                if (!att.IsMissingFile && !att.IsMissingModel && att.DisplayFlag)
                {
                    System.Diagnostics.Debug.WriteLine(
                      "         " +
                      modelReference.DesignFile.Name + " [" + modelReference.Name + "] : " +
                      att.DesignFile.Name + " [" + att.Name + "]");
                    String fileName = att.DesignFile.Name;
                    int ctr1 = 0;
                    // The Attachment is cast to ModelReference so the same method can scan its
                    // attachments and elements.
                    Bentley.Interop.MicroStationDGN.ModelReference attModelRef = (Bentley.Interop.MicroStationDGN.ModelReference)att;
                    try
                    {
                        GetModelElements(attModelRef, elements);
                    }
                    catch (Exception ex)
                    {
                        System.Windows.Forms.MessageBox.Show("Exception encountered in file: " + attModelRef.DesignFile.FullName + " model: " + attModelRef.Name);
                    }

                }
            }

            //load all of the elements
            try
            {
                Bentley.Interop.MicroStationDGN.ElementEnumerator enum2;
                Bentley.Interop.MicroStationDGN.ElementScanCriteria scan = new Bentley.Interop.MicroStationDGN.ElementScanCriteriaClass();
                // Non-graphical elements are excluded by the scan itself.
                scan.ExcludeNonGraphical();
                enum2 = modelReference.Scan(scan);

                while (enum2.MoveNext())
                {
                    Bentley.Interop.MicroStationDGN.Element elm = (Bentley.Interop.MicroStationDGN.Element)enum2.Current;

                    elements.Add(elm);
                }
            }
            catch (Exception ex)
            {

                System.Windows.Forms.MessageBox.Show("Exception encountered in file: " + modelReference.DesignFile.FullName + " model: " + modelReference.Name);
            }

        }


        public static void NetMethod(String unparsed)
        {
        }

        /// <summary>
        /// Hands the active design file's full path and the active model's name to
        /// COMMethod.COMway.
        /// </summary>
        public static void COMway(String unparsed)
        {
            COMMethod.COMway(Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveDesignFile.FullName, Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference.Name);

        }
    }
}
