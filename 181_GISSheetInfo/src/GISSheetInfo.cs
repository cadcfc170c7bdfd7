/*
 * Scans a folder tree for design files and turns the qualifying models in each one into
 * GISSheetInfo records. LoadFolderSheetInformation walks the files, reports progress in the
 * message center, and passes each model to LoadSingleSheetInfo. LoadSingleSheetInfo reads the
 * sheet definition and file title, and searches cell headers for SheetTitle_Top and
 * SheetTitle_Bottom properties. Files opened by the scan are closed once their models are read,
 * while the active file stays open. An error on one model or file is swallowed or shown in a
 * dialog, and the scan moves on.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Bentley.Interop.MicroStationDGN;
using PELTELIN.CADD.Bentley.Connect;
using Application = Bentley.Interop.MicroStationDGN.Application;
using DesignFile = Bentley.Interop.MicroStationDGN.DesignFile;
using MicroStationMessageCenter = Bentley.MstnPlatformNET.MessageCenter;
using MicroStationMessageType = Bentley.MstnPlatformNET.MessageType;
using MicroStationUtilities = Bentley.MstnPlatformNET.InteropServices.Utilities;

namespace GISSheetInfo
{
    /// <summary>
    /// One record per sheet model, filled in by LoadSingleSheetInfo.
    /// </summary>
    public class GISSheetInfo
    {
        /// <summary>
        /// Holds the full path with the file name removed, so "C:\Jobs\A\plan1.dgn" with name
        /// "plan1.dgn" becomes "C:\Jobs\A\".
        /// </summary>
        public string fileName { get; set; }
        public string shortFilename { get; set; }
        public string modelName { get; set; }
        public string sheetNumber { get; set; }
        /// <summary>
        /// Starts as the model's own description but becomes "Top\Bottom" when both sheet titles
        /// are found.
        /// </summary>
        public string modelDescription { get; set; }
        public string SheetTitle_Top { get; set; }
        public string SheetTitle_Bottom { get; set; }
        public string fileDescription { get; set; }
        public int modelId { get; set; }

        /// <summary>
        /// Returns a list of sheet information for the models of the design files in a folder
        /// </summary>
        /// <returns>The sheet information that was collected</returns>
        public static List<GISSheetInfo> LoadFolderSheetInformation(string folderPath)
        {
            var planTokens = global::GISSheetInfo.Properties.Settings.Default.PlanFilenames.Split(';').ToList();
            var sheetInformation = new List<GISSheetInfo>();
            if (Directory.Exists(folderPath))
            {
                var app = MicroStationUtilities.ComApp;

                var di = new DirectoryInfo(folderPath);
                // On Windows the pattern "*.dgn" also matches longer extensions such as ".dgnlib",
                // so the Where keeps only files whose extension is exactly ".dgn".
                var planFiles = di.GetFiles("*.dgn", SearchOption.AllDirectories).Where(f => f.Extension == ".dgn")
                    .ToArray();
                // One-based progress counter; it advances for every listed file, including ones
                // that no longer exist or fail.
                int currentFile = 1;
                bool isOrigFile = true;
                try
                {
                    foreach (var fi in planFiles)
                    {
                        var dgnPath = fi.FullName;
                        var msg = $"Processing file {currentFile} of {planFiles.Length} files";
                        MicroStationMessageCenter.Instance.ShowMessage(
                            MicroStationMessageType.Info, msg, msg,
                            Bentley.MstnPlatformNET.MessageAlert.None);

                        // Guards against a file removed after the directory was listed.
                        if (System.IO.File.Exists(dgnPath))
                        {
                            try
                            {
                                DesignFile dgnFile = app.ActiveDesignFile;
                                // When the path matches the active file (case-insensitive), the
                                // already open ActiveDesignFile is reused instead of opening it a
                                // second time.
                                if (dgnPath.ToLower() != Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnFile().GetFileName().ToLower())
                                {
                                    // Open Design File
                                    dgnFile = app.OpenDesignFileForProgram(dgnPath, true);
                                    // Marks the file as opened here so it gets closed after its
                                    // models are read.
                                    isOrigFile = false;
                                }
                                else
                                {
                                    isOrigFile = true;
                                }
                                // Keeps sheet models from any file, and every model from files
                                // whose name starts with "plan" or "qtds" (case-insensitive); a
                                // design model in "Roads.dgn" is skipped.
                                foreach (ModelReference dgnModel in dgnFile.Models)
                                {
                                    try
                                    {
                                        //Correct model type?
                                        if (dgnModel.Type != MsdModelType.Sheet &&
                                            !dgnFile.Name.ToLower().StartsWith("plan") &&
                                            !dgnFile.Name.ToLower().StartsWith("qtds"))
                                        {
                                            continue;
                                        }

                                        // An exception while reading one model drops only that
                                        // model; the empty catch keeps the loop going.
                                        var sheetInfo = LoadSingleSheetInfo(dgnFile, dgnModel, folderPath);
                                        sheetInformation.Add(sheetInfo);
                                    }
                                    catch
                                    {
                                    }
                                }

                                // Only files opened by this loop are closed, which leaves the
                                // user's active file open.
                                if (isOrigFile == false)
                                {
                                    dgnFile.Close();
                                }
                            }
                            catch (Exception)
                            {
                                // Any failure on a file is reported in a dialog and the next file
                                // is processed.
                                MessageBox.Show(
                                    $"Error processing file: {fi.FullName}\r\n Processing of other files will continue");
                            }

                        }

                        currentFile++;
                    }

                    // The counter started at 1, so one is subtracted to give the number of files
                    // walked.
                    var message = $"Sheet mining complete: {currentFile - 1} files processed";
                    MicroStationMessageCenter.Instance.ShowMessage(MicroStationMessageType.Info, message,
                        message, Bentley.MstnPlatformNET.MessageAlert.None);

                }
                catch (Exception)
                {
                }

            }

            // A missing folder returns an empty list; a failure in the outer loop returns whatever
            // was collected up to that point.
            return sheetInformation;
        }

        /// <summary>
        /// Builds one record from a model, using the model's sheet definition for the sheet number
        /// and its cell headers for the titles.
        /// </summary>
        public static GISSheetInfo LoadSingleSheetInfo(DesignFile dgnFile, ModelReference dgnModel, string folderPath)
        {
            Application app = MicroStationUtilities.ComApp;
            double dgnUOR = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel().GetModelInfo().UorPerMaster;

            GISSheetInfo gISSheetInfo = new GISSheetInfo();

            SheetDefinition sheetDef = dgnModel.GetSheetDefinition();

            gISSheetInfo.fileName = dgnModel.DesignFile.FullName.Replace(dgnFile.Name, "");
            gISSheetInfo.modelDescription = dgnModel.Description;
            try
            {
                // Reading the title can throw, so the description falls back to an empty string.
                gISSheetInfo.fileDescription = dgnFile.Title;
            }
            catch
            {
                gISSheetInfo.fileDescription = "";
            }

            // shortFilename stays null when no folder path is given.
            if (!string.IsNullOrEmpty(folderPath))
            {
                gISSheetInfo.shortFilename = dgnFile.Name;
            }
            gISSheetInfo.modelName = dgnModel.Name;
            gISSheetInfo.sheetNumber = sheetDef.SheetName;

            List<string> customSchemaNames = ItemTypes.GetCustomSchemasNamesForModel();
            // Resetting, excluding every type and then including cell headers limits the scan to
            // cell header elements.
            ElementScanCriteria ecsCells = new ElementScanCriteriaClass();
            ecsCells.Reset();
            ecsCells.ExcludeAllTypes();
            ecsCells.IncludeType(MsdElementType.CellHeader);

            ElementEnumerator eeCells = dgnModel.Scan(ecsCells);
            while (eeCells.MoveNext())
            {
                if (eeCells.Current.IsCellElement())
                {
                    Element currentCell = (Element)eeCells.Current;
                    PropertyHandler propHander = app.CreatePropertyHandler(currentCell);
                    // The selection succeeds only when the cell carries that property; a later
                    // cell overwrites an earlier value, so the last match in scan order wins.
                    if (propHander.SelectByAccessString("SheetTitle_Top"))
                    {
                        gISSheetInfo.SheetTitle_Top = (string)propHander.GetValue();
                    }
                    if (propHander.SelectByAccessString("SheetTitle_Bottom"))
                    {
                        gISSheetInfo.SheetTitle_Bottom = (string)propHander.GetValue();
                    }
                }
            }

            // Both titles must be non-empty: Top "MAIN ST" and Bottom "PLAN" give "MAIN ST\PLAN",
            // while a single title leaves the model description unchanged.
            if (!string.IsNullOrEmpty(gISSheetInfo.SheetTitle_Top) && !string.IsNullOrEmpty(gISSheetInfo.SheetTitle_Bottom))
            {
                gISSheetInfo.modelDescription = gISSheetInfo.SheetTitle_Top + @"\" + gISSheetInfo.SheetTitle_Bottom;
            }

            return gISSheetInfo;
        }
    }
}
