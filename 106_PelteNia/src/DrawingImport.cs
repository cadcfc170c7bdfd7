/*
 * Drives a hidden AutoCAD instance on a background worker to pull drainage data from a list of
 * drawings and then writes an Excel report. ImportFiles starts the worker. ImportFilesDoWork loads
 * a command assembly into AutoCAD and runs a command per drawing that writes an XML file. It waits
 * for that file and parses it into the shared App.structureItems and App.pipeItems lists. Progress
 * updates and the completion handler touch the main window. Cancel only raises a flag that the
 * worker checks between steps. The worker and the completion handler share acadDoc and
 * errorMessage: the handler closes AutoCAD if acadDoc is still set and shows errorMessage if it is
 * non-empty.
 */
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows;
using System.Windows.Documents;
using System.Xml.Linq;
using System.IO;
using System.Reflection;
using DocumentFormat.OpenXml.Drawing.Charts;
using DocumentFormat.OpenXml.Drawing.Diagrams;
using DocumentFormat.OpenXml.Drawing.Wordprocessing;

namespace PelteNia
{
    public class DrawingImport
    {
        private BackgroundWorker backgroundWorker { get; set; }
        private AcadDocument acadDoc { get; set; }
        private List<string> files { get; set; }
        private string excelPath { get; set; }
        /// <summary>
        /// Selects the report: 0 exports drainage, 1 exports analysis, and any other value skips
        /// export but still opens excelPath.
        /// </summary>
        private int report { get; set; }
        /// <summary>
        /// Set by the worker's catch block instead of letting exceptions reach RunWorkerCompleted,
        /// so errors surface only through this field.
        /// </summary>
        private string errorMessage { get; set; }

        public DrawingImport(List<string> files, string excelPath, int report)
        {
            this.files = files;
            this.excelPath = excelPath;
            this.report = report;
        }

        /// <summary>
        /// Asynchronously imports many files one at a time to utilize the ProgressChanged
        /// </summary>
        public void ImportFiles()
        {
            try
            {
                backgroundWorker = new BackgroundWorker();
                backgroundWorker.WorkerReportsProgress = true;
                backgroundWorker.WorkerSupportsCancellation = true;
                backgroundWorker.DoWork += ImportFilesDoWork;
                backgroundWorker.ProgressChanged += ImportFilesDoWorkProgressChanged;
                backgroundWorker.RunWorkerCompleted += ImportFilesRunWorkerCompleted;
                backgroundWorker.RunWorkerAsync();
            }
            catch { }
        }

        /// <summary>
        /// The Background Process that actually opens the cad file and parses the attributes
        /// </summary>
        private void ImportFilesDoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // Cleared on every run so a message from an earlier import is not shown again by
                // the completion handler.
                errorMessage = String.Empty;
                // Progress 0 is the signal ImportFilesDoWorkProgressChanged uses to reveal the
                // progress grid and enable the cancel button.
                backgroundWorker.ReportProgress(0, String.Empty);
                string xmlPath = AppDomain.CurrentDomain.BaseDirectory + "Drainage.xml";
                System.IO.File.Delete(xmlPath);

                //Start AutoCAD and load the drainage command assembly
                backgroundWorker.ReportProgress(5, "Loading AutoCAD");
                if (backgroundWorker.CancellationPending == true)
                {
                    e.Cancel = true;
                    return;
                }
                // Creates a new AutoCAD instance through COM. The minimized, hidden state is
                // applied again after each step that interacts with it.
                AcadApplication acadApp = new AcadApplicationClass();
                acadApp.WindowState = AcWindowState.acMin;
                acadApp.Visible = false;
                acadDoc = acadApp.ActiveDocument;
                acadApp.WindowState = AcWindowState.acMin;
                acadApp.Visible = false;
                if (backgroundWorker.CancellationPending == true)
                {
                    // This cancel point quits AutoCAD itself and clears acadDoc. The later cancel
                    // points leave acadDoc set so the completion handler closes it.
                    acadApp.Quit();
                    acadDoc = null;
                    e.Cancel = true;
                    return;
                }
                string assemblyPath = AppDomain.CurrentDomain.BaseDirectory + "PelteNiaCommand.dll";
                // Backslashes are doubled because the path is embedded in an AutoLISP string
                // literal, where a single backslash starts an escape.
                assemblyPath = assemblyPath.Replace("\\", "\\\\");
                acadDoc.SendCommand("(command \"NETLOAD\" \"" + assemblyPath + "\") ");
                acadApp.WindowState = AcWindowState.acMin;
                acadApp.Visible = false;
                if (backgroundWorker.CancellationPending == true)
                {
                    e.Cancel = true;
                    return;
                }

                //Update Progress
                int i = 1;
                int count = files.Count;
                foreach (string file in files)
                {
                    //Delete File if Exists
                    if (System.IO.File.Exists(xmlPath))
                    {
                        // Removing the previous drawing's output first makes WaitForFile wait for
                        // this drawing's file rather than return at once on a stale one.
                        System.IO.File.Delete(xmlPath);
                    }

                    //Update Progress
                    backgroundWorker.ReportProgress((int)(10 + 80 * (i / (double)count)), "Parsing Drainage Info (" + i + "/" + count + "): \n" + file);
                    string filePath = file.Replace("\\", "\\\\");
                    string dataFilePath = xmlPath.Replace("\\", "\\\\");
                    acadDoc.SendCommand("( PELTELINDrainage \"" + filePath + "\" \"" + dataFilePath + "\" ) ");
                    // The send call can return before the command has written the data file.
                    Common.WaitForFile(xmlPath);
                    acadApp.WindowState = AcWindowState.acMin;
                    acadApp.Visible = false;

                    //Check for cancel
                    if (backgroundWorker.CancellationPending == true)
                    {
                        e.Cancel = true;
                        return;
                    }

                    //Import Data from XML
                    ImportDrainageFromXML(xmlPath);

                    //Check for cancel
                    if (backgroundWorker.CancellationPending == true)
                    {
                        e.Cancel = true;
                        return;
                    }
                    i++;
                }

                //Delete File if Exists
                if (System.IO.File.Exists(xmlPath))
                {
                    System.IO.File.Delete(xmlPath);
                }


                //Quit AutoCAD
                backgroundWorker.ReportProgress(95, "Closing AutoCAD");
                // Closes without saving. Clearing acadDoc keeps the completion handler from
                // closing it a second time.
                acadDoc.Close(false, Type.Missing);
                acadDoc = null;
                acadApp.Quit();
                if (backgroundWorker.CancellationPending == true)
                {
                    e.Cancel = true;
                    return;
                }

                //Generate Excel Report
                backgroundWorker.ReportProgress(98, "Generating Excel");
                // The export runs after AutoCAD has quit and reads from the shared item lists
                // filled by ImportDrainageFromXML.
                if(report == 0)
                {
                    ExcelGeneration.ExportDrainage(excelPath);
                }
                else if(report ==1)
                {
                    ExcelGeneration.ExportAnalysis(excelPath);
                }

                backgroundWorker.ReportProgress(100, String.Empty);

                //Open Excel File
                Process.Start(excelPath);
            }
            catch (Exception ex)
            {
                errorMessage = ex.Message;
            }
            e.Cancel = true;

        }

        /// <summary>
        /// Update the UI on progress changes
        /// </summary>
        private void ImportFilesDoWorkProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // BackgroundWorker raises this on the thread that started it, so the window controls
            // can be updated directly. Every ReportProgress call passes a string, so UserState is
            // never null here.
            App.mainWindow.pbProgress.Value = e.ProgressPercentage;
            App.mainWindow.tbProgress.Text = e.UserState.ToString();
            if (App.mainWindow.pbProgress.Value == 0)
            {
                App.mainWindow.gridProgress.Visibility = Visibility.Visible;
                App.mainWindow.btnCancel.IsEnabled = true;
            }
        }

        /// <summary>
        /// Import the data from the xml file
        /// </summary>
        private void ImportDrainageFromXML(string path)
        {
            XDocument xmlDoc = XDocument.Load(path);
            // Items are appended to the application-wide lists and never cleared here, so data
            // from all drawings in the run, and from earlier runs, accumulates. A missing
            // attribute or an unparsable value throws and aborts the run through the worker's
            // catch.
            foreach (XElement item in xmlDoc.Root.Elements("Structures").Elements("Structure"))
            {
                StructureItem cItem = new StructureItem();
                cItem.name = item.Attribute("Name").Value;
                // Alignment, part description and part size are upper-cased, presumably so catalog
                // lookup and reporting compare them consistently.
                cItem.alignment = item.Attribute("Alignment").Value.ToUpper();
                cItem.station = item.Attribute("Station").Value;
                cItem.side = bool.Parse(item.Attribute("Side").Value);
                cItem.partDescription = item.Attribute("PartDescription").Value.ToUpper();
                cItem.partSizeName = item.Attribute("PartSizeName").Value.ToUpper();
                cItem.lb = Double.Parse(item.Attribute("LB").Value);
                cItem.sy = Double.Parse(item.Attribute("SY").Value);
                cItem.cy = Double.Parse(item.Attribute("CY").Value);

                //Get Catalog Info
                CatalogCategory.GetCatalogInfo(ref cItem);

                App.structureItems.Add(cItem);
            }

            //Add Pipe Data to List
            foreach (XElement item in xmlDoc.Root.Elements("Pipes").Elements("Pipe"))
            {
                PipeItem cItem = new PipeItem();
                cItem.name = item.Attribute("Name").Value;
                cItem.partSizeName = item.Attribute("PartSizeName").Value;
                // A single pass replaces non-overlapping pairs, so two spaces become one but a run
                // of three becomes two.
                cItem.partSizeName = cItem.partSizeName.Replace("  ", " ");
                // Length and Diameter are parsed as integers, so a decimal value such as "12.5"
                // throws.
                cItem.length = int.Parse(item.Attribute("Length").Value);
                cItem.structureStartName = item.Attribute("StructureStartName").Value;
                cItem.structureEndName = item.Attribute("StructureEndName").Value;
                cItem.isRound = bool.Parse(item.Attribute("IsRound").Value);
                cItem.diameter = int.Parse(item.Attribute("Diameter").Value);
                App.pipeItems.Add((cItem));
            }
        }

        /// <summary>
        /// Do work when import has completed
        /// </summary>
        private void ImportFilesRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Closes the document and quits the CAD instance if the worker exited early through
            // cancellation or an error before it closed it itself.
            if (acadDoc != null)
            {
                AcadApplication acadApp = acadDoc.Application;
                acadDoc.Close(false, Type.Missing);
                acadDoc = null;
                acadApp.Quit();
            }

            // Runs for success, cancellation and error alike, so the UI is always restored.
            App.mainWindow.gridProgress.Visibility = Visibility.Collapsed;
            App.mainWindow.EnableGUI();

            // Only the worker's catch sets a non-empty message, so cancellation alone shows no
            // dialog.
            if (errorMessage != String.Empty)
            {
                MessageBox.Show(App.mainWindow, errorMessage, "Error", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// Cancel the Data Import
        /// </summary>
        public void Cancel()
        {
            App.mainWindow.btnCancel.IsEnabled = false;
            App.mainWindow.tbProgress.Text += " - Canceling...";
            // CancelAsync only sets CancellationPending. A drawing command or file wait already in
            // progress finishes before the worker reaches its next check and stops.
            backgroundWorker.CancelAsync();
        }
    }
}
