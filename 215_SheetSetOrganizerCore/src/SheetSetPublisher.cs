/*
 * Batch-plots drawing layouts to files. PlotFiles walks each sheet set and its drawings in list
 * order and calls PlotLayouts once per drawing. PlotLayouts closes the active document and opens
 * the drawing read-only. It plots each paper-space layout that has a matching entry in the
 * drawing's sheet list to that entry's PlotFilePath, using extents, scale-to-fit, centering and a
 * fixed device and media. Sheet failures come back as ECSO_PlotSheetErrorData entries rather than
 * exceptions, so later sheets still run. CycleLayouts repeats the open-and-switch walk with
 * diagnostic messages and does not plot.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.PlottingServices;
using Autodesk.AutoCAD.Runtime;
using PELTELIN.CADD.Civil3D.Core;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;

using Exception = System.Exception;

namespace SheetSetOrganizerCore
{
    /// <summary>
    /// Plots the registered layouts of drawing files.
    /// </summary>


    public class SheetSetPublisher
    {

        /// <summary>
        /// Plots every drawing of every sheet set in list order and joins their sheet errors into
        /// one result. Empty lists give an empty error list. A drawing that cannot be opened gives
        /// one error entry; an exception from closing a drawing is not caught here and stops the
        /// remaining drawings. userPrompt pauses after each drawing.
        /// </summary>
        public static ECSO_PlotErrorData PlotFiles(ECSO_PlotData plotFileData, bool userPrompt)
        {
            // One result object collects the error entries of every drawing; a run with no
            // failures returns it with an empty list.
            ECSO_PlotErrorData plotErrorData = new ECSO_PlotErrorData();
            foreach (ECSO_PlotSheetSetFileData plotSheetsetData in plotFileData.PlotSheetSetFileDataList)
            {
                string sheetSetFilePath = plotSheetsetData.SheetSetFilePath;
                foreach (ECSO_PlotDrawingFileData plotDrawingData in plotSheetsetData.PlotDrawingFileDataList)
                {
                    List<ECSO_PlotSheetErrorData> plotSheetErrorDataList = PlotLayouts(sheetSetFilePath, plotDrawingData, userPrompt);
                    // Appending keeps the entries grouped by drawing, in the order the drawings
                    // were plotted.
                    plotErrorData.PlotSheetErrorDataList.AddRange(plotSheetErrorDataList);
                }
            }
            return plotErrorData;
        }

        // method brakes out a single drawing file(*.dwg) and loops thorugh plotting each layout

        private static List<ECSO_PlotSheetErrorData> PlotLayouts(string sheetSetFilePath, ECSO_PlotDrawingFileData plotDrawingFileData, bool userPrompt)
        {
            // The device configuration and media are the same for every layout and are copied onto
            // every error entry, so a failure report names the output target that was tried.
            string drawingFilePath = plotDrawingFileData.DrawingFilePath;
            string pcString = "FDOTPDF.pc3";      // set PELTELIN plot target as PDF virtual printer   
            string pmString = "ANSI_B_(11.00_x_17.00_Inches)";   // set the Plot size to 11 x 17
            List<ECSO_PlotSheetErrorData> plotSheetErrorDataList = new List<ECSO_PlotSheetErrorData>();


            int iCount = 1;
            // isDebugging is false here, so each editor.GetString pause it guards is skipped; only
            // userPrompt can pause this method.
            bool isDebugging = false;


            // close an open drawing since dwgs content could be identical and plotting a drawing will lock it from other processes
            if (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument != null)
            {
                // CloseAndDiscard throws away any unsaved changes in the active drawing before the
                // next one is opened.
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();
            }


            Autodesk.AutoCAD.ApplicationServices.Document acDoc;
            try
            {
                // The second argument opens the file read-only; together with CloseAndDiscard at
                // the end, this means the layout switches made below are never saved to the
                // drawing.
                acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(drawingFilePath,true); // open dwg
            }
            catch (Exception ex)
            {
                // When the open fails, the drawing gets exactly one entry with no SheetLayoutName,
                // and none of its layouts are tried.
                ECSO_PlotSheetErrorData openErrorData = new ECSO_PlotSheetErrorData();
                openErrorData.PlotDeviceName = pcString;
                openErrorData.MediaName = pmString;
                openErrorData.DrawingFilePath = drawingFilePath;
                openErrorData.ErrorMessage = ex.Message;
                openErrorData.MessageString = "Unable to Open Drawing: " + drawingFilePath;
                plotSheetErrorDataList.Add(openErrorData);
                return plotSheetErrorDataList;
            }

            // The document is read from MdiActiveDocument rather than from acDoc, so this relies
            // on Open having made the new drawing active; the editor and database below belong to
            // whichever document that is.
            Document document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Editor editor = document.Editor;
            Database database = document.Database;
            // The transaction starts before the lock is taken, but it is disposed inside the lock
            // by the inner using block.
            Transaction transaction = database.TransactionManager.StartTransaction();

            // The lock covers the layout switching and plotting, and it is released before the
            // drawing is closed below.
            using (document.LockDocument())
            {
                using (transaction)
                {
                    if (isDebugging) editor.GetString("Press any key to Begin...");

                    // Walking the block table visits every block record, and the layout-owning
                    // ones are picked out below.
                    BlockTable blockTable = (BlockTable)transaction.GetObject(database.BlockTableId, OpenMode.ForRead);

                    foreach (ObjectId objectId in blockTable)
                    {
                        BlockTableRecord blockTableRecord = (BlockTableRecord)transaction.GetObject(objectId, OpenMode.ForRead);

                        // IsLayout is true for model space and for paper-space blocks, and the
                        // case-insensitive name comparison drops model space. For example,
                        // *Paper_Space and *Paper_Space0 pass, while *Model_Space and ordinary
                        // block definitions do not.
                        if ((blockTableRecord.IsLayout) && blockTableRecord.Name.ToUpper() != BlockTableRecord.ModelSpace.ToUpper())
                        {
                            // plotSheetData is filled only when a registered entry matches, so an
                            // error raised before the match carries an unset SheetLayoutName.
                            ECSO_PlotSheetData plotSheetData = new ECSO_PlotSheetData();
                            try
                            {
                                Layout layout = (Layout)transaction.GetObject(blockTableRecord.LayoutId, OpenMode.ForRead);

                                // Every paper-space layout name is echoed, whether or not it is
                                // registered.
                                editor.WriteMessage("\n*** layout.LayoutName: " + layout.LayoutName + " ***\n");

                                bool hasLayout = false;
                                // The comparison is exact and case-sensitive; the first matching
                                // entry wins and later duplicates are ignored.
                                foreach (ECSO_PlotSheetData plotSheetDataXml in plotDrawingFileData.PlotSheetDataList)
                                {
                                    if (plotSheetDataXml.SheetLayoutName == layout.LayoutName)
                                    {
                                        plotSheetData.PlotFilePath = plotSheetDataXml.PlotFilePath;
                                        plotSheetData.SheetLayoutName = plotSheetDataXml.SheetLayoutName;
                                        hasLayout = true;
                                        break;
                                    }
                                }
                                // Layouts with no matching entry produce no error entry, so they
                                // do not appear in the result at all.
                                if (hasLayout)
                                {
                                    // SheetSetOrganizerCore will process only layouts that have an xml entry registered

                                    LayoutManager.Current.CurrentLayout = layout.LayoutName;
                                    // The layout is made current first because the check inside
                                    // the plot block compares CurrentLayout against this same
                                    // name.
                                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 0);   // force layout to show absolute plottingS
                                    editor.SwitchToPaperSpace();                   // jump to paperspace for plot 

                                    // The override settings start as a copy of the layout's own
                                    // plot settings, so anything not changed below is kept; the
                                    // layout itself is opened for read and is not modified.
                                    PlotSettings plotSettings = new PlotSettings(layout.ModelType);
                                    plotSettings.CopyFrom(layout);

                                    PlotInfo plotInfo = new PlotInfo();
                                    plotInfo.Layout = blockTableRecord.LayoutId;

                                    PlotSettingsValidator plotSettingsValidator = PlotSettingsValidator.Current;
                                    StringCollection plotDeviceList = plotSettingsValidator.GetPlotDeviceList();
                                    StringCollection mediaNameList = plotSettingsValidator.GetCanonicalMediaNameList(plotSettings);

                                    // These calls apply extents, standard scale-to-fit and
                                    // centering. If the device configuration or media name is
                                    // rejected, the exception lands in the outer catch and is
                                    // recorded as a validation error.
                                    plotSettingsValidator.SetPlotType(plotSettings, Autodesk.AutoCAD.DatabaseServices.PlotType.Extents); // Plot Extent is "Extents"
                                    plotSettingsValidator.SetUseStandardScale(plotSettings, true);                               // set custom plotscale to use standard plot scale
                                    plotSettingsValidator.SetStdScaleType(plotSettings, Autodesk.AutoCAD.DatabaseServices.StdScaleType.ScaleToFit); // Select ScaleToFit (of many StdScaleType options available)
                                    plotSettingsValidator.SetPlotCentered(plotSettings, true);                                   // select Plot OffSet (=CENTERED)
                                    plotSettingsValidator.SetPlotConfigurationName(plotSettings, pcString, pmString);

                                    PlotInfoValidator plotInfoValidator = new PlotInfoValidator();
                                    // MatchEnabled lets validation use a matching media when the
                                    // requested one is not found on the device.
                                    plotInfoValidator.MediaMatchingPolicy = MatchingPolicy.MatchEnabled;
                                    // The new settings reach the plot only through
                                    // OverrideSettings; the layout's stored page setup stays as it
                                    // was.
                                    plotInfo.OverrideSettings = plotSettings;

                                    // plotInfo must be validated before BeginDocument and
                                    // BeginPage accept it; a failure here is also recorded by the
                                    // outer catch.
                                    plotInfoValidator.Validate(plotInfo);

                                    // If another plot is running, this layout is skipped with only
                                    // a command-line message and no error entry is added.
                                    if (PlotFactory.ProcessPlotState == ProcessPlotState.NotPlotting)
                                    {
                                        // A new engine and progress dialog are created for each
                                        // layout, and their using blocks dispose them even when
                                        // the plot throws.
                                        using (PlotEngine plotEngine = PlotFactory.CreatePublishEngine())
                                        {
                                            // The arguments ask for a real plot rather than a
                                            // preview, a count of one sheet, and a cancel-sheet
                                            // button.
                                            using (PlotProgressDialog plotProgressDialog = new PlotProgressDialog(false, 1, true))
                                            {
                                                try
                                                {
                                                    plotProgressDialog.set_PlotMsgString(PlotMessageIndex.DialogTitle, "SheetSet Organizer Publish Job Progress");
                                                    plotProgressDialog.set_PlotMsgString(PlotMessageIndex.CancelJobButtonMessage, " Now Processing Sheet: " + LayoutManager.Current.CurrentLayout + " (" + Path.GetFileName(drawingFilePath) + ")");
                                                    plotProgressDialog.set_PlotMsgString(PlotMessageIndex.CancelSheetButtonMessage, "Cancel Job");
                                                    plotProgressDialog.set_PlotMsgString(PlotMessageIndex.SheetSetProgressCaption, "Cancel Sheet");
                                                    plotProgressDialog.set_PlotMsgString(PlotMessageIndex.SheetProgressCaption, "Sheet Set Progress");

                                                    plotProgressDialog.set_PlotMsgString(PlotMessageIndex.SheetProgress, "Sheet Progress");

                                                    // Guards against the current layout having changed
                                                    // since it was set. Throwing here sends the case to
                                                    // the inner catch, where it is recorded as a plot
                                                    // failure, not a validation failure.
                                                    if (LayoutManager.Current.CurrentLayout != layout.LayoutName)
                                                    {
                                                        throw new Exception("Post Validation Error: Current Layout Tab Changed!!!" + "\n" +
                                                            "The LayoutManager.Current.CurrentLayout is set to \"" + LayoutManager.Current.CurrentLayout + "\" and should be set to \"" + layout.LayoutName + "\"." + "\n\n");
                                                    }
                                                    int lastSlashindex = acDoc.Name.LastIndexOf(@"\");
                                                    string dwgFileName = acDoc.Name.Substring(lastSlashindex + 1);
                                                    editor.WriteMessage("\n*** Start Plotting ***\n");
                                                    editor.WriteMessage("\n*** Drawing File: " + drawingFilePath + " ***\n");
                                                    editor.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + " ***\n");
                                                    editor.WriteMessage("\n*** layout.LayoutName: " + layout.LayoutName + " ***\n");

                                                    editor.WriteMessage("\n*** plotSheetData.SheetLayoutName: " + plotSheetData.SheetLayoutName + " ***\n");

                                                    // The engine calls must nest in this order: plot,
                                                    // document, page, then graphics. Each Begin has its
                                                    // matching End below, closed in reverse order.
                                                    plotProgressDialog.OnBeginPlot();
                                                    ((PlotProgress)plotProgressDialog).IsVisible = true;
                                                    plotEngine.BeginPlot(plotProgressDialog, null);
                                                    // Copies is 1 and plotToFile is true, so the output
                                                    // is written to the registered PlotFilePath, with
                                                    // acDoc.Name passed as the document name.
                                                    plotEngine.BeginDocument(plotInfo, acDoc.Name, null, 1, true, plotSheetData.PlotFilePath);

                                                    // Sheet progress is set to 50 before the page starts
                                                    // and to 100 after it; these values only move the
                                                    // bar.
                                                    plotProgressDialog.OnBeginSheet();
                                                    ((PlotProgress)plotProgressDialog).LowerSheetProgressRange = 0;
                                                    ((PlotProgress)plotProgressDialog).UpperSheetProgressRange = 100;
                                                    ((PlotProgress)plotProgressDialog).SheetProgressPos = 50;
                                                    // BeginPage gets lastPage true because each document
                                                    // here holds exactly one sheet.
                                                    PlotPageInfo plotPageInfo = new PlotPageInfo();
                                                    plotEngine.BeginPage(plotPageInfo, plotInfo, true, null);
                                                    ((PlotProgress)plotProgressDialog).SheetProgressPos = 100;

                                                    // The generate-graphics pair is called back to back,
                                                    // between BeginPage and EndPage, as the engine
                                                    // sequence requires.
                                                    plotEngine.BeginGenerateGraphics(null);
                                                    plotEngine.EndGenerateGraphics(null);
                                                    plotEngine.EndPage(null);
                                                    plotProgressDialog.OnEndSheet();
                                                    plotEngine.EndDocument(null);
                                                    plotProgressDialog.OnEndPlot();
                                                    plotEngine.EndPlot(null);
                                                    editor.WriteMessage("\n*** End Plotting ***\n");

                                                    iCount++;
                                                    // equilvalent to return in a macro; pauses so user can see any messages displaed by plot engine at end of plot job
                                                    if (isDebugging) editor.GetString("Press any key to continue...");
                                                }
                                                catch (Exception ex)
                                                {
                                                    // A plot failure adds one entry for this layout and
                                                    // the loop moves on to the next layout; the using
                                                    // blocks still dispose the engine and dialog.
                                                    ECSO_PlotSheetErrorData plotSheetErrorData = new ECSO_PlotSheetErrorData();
                                                    plotSheetErrorData.PlotDeviceName = pcString;
                                                    plotSheetErrorData.MediaName = pmString;
                                                    plotSheetErrorData.DrawingFilePath = drawingFilePath;
                                                    plotSheetErrorData.SheetLayoutName = plotSheetData.SheetLayoutName;
                                                    plotSheetErrorData.ErrorMessage = ex.Message;
                                                    plotSheetErrorData.MessageString = "Unable to Plot Sheet: " + plotSheetData.SheetLayoutName;
                                                    plotSheetErrorDataList.Add(plotSheetErrorData);

                                                    editor.WriteMessage("\n*** PLOTTING ERROR ***\n");
                                                    editor.WriteMessage("\n" + ex.Message + "\n");
                                                    editor.WriteMessage("\n*** Drawing File: " + drawingFilePath + " ***\n");
                                                    editor.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + " ***\n");
                                                    editor.WriteMessage("\n*** layout.LayoutName: " + layout.LayoutName + " ***\n");

                                                    editor.WriteMessage("\n*** plotSheetData.SheetLayoutName: " + plotSheetData.SheetLayoutName + " ***\n");
                                                    if (isDebugging) editor.GetString("Press any key to continue...");
                                                }
                                            }
                                        }
                                    }
                                    else
                                    {
                                        editor.WriteMessage("\nAnother plot is in progress.");
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                // Anything thrown between reading the layout and entering the plot
                                // block, including settings and validation errors, is recorded
                                // here under the validation message.
                                ECSO_PlotSheetErrorData plotSheetErrorData = new ECSO_PlotSheetErrorData();
                                plotSheetErrorData.PlotDeviceName = pcString;
                                plotSheetErrorData.MediaName = pmString;
                                plotSheetErrorData.DrawingFilePath = drawingFilePath;
                                plotSheetErrorData.SheetLayoutName = plotSheetData.SheetLayoutName;
                                plotSheetErrorData.ErrorMessage = ex.Message;
                                plotSheetErrorData.MessageString = "Unable to Validate Plot Layout Settings: " + plotSheetData.SheetLayoutName;
                                plotSheetErrorDataList.Add(plotSheetErrorData);

                                editor.WriteMessage("\n*** PLOT VALIDATION ERROR ***\n");
                                editor.WriteMessage("\n" + ex.Message + "\n");
                                editor.WriteMessage("\n*** Drawing File: " + drawingFilePath + " ***\n");
                                editor.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + " ***\n");
                                editor.WriteMessage("\n*** plotSheetData.SheetLayoutName: " + plotSheetData.SheetLayoutName + " ***\n");
                                if (isDebugging) editor.GetString("Press any key to continue...");
                            }
                        }


                    }// foreach (ObjectId objectId in blockTable)

                    // Nothing was opened for write, so committing only ends the transaction; the
                    // document is discarded below either way.
                    transaction.Commit();
                }
            }
            if (isDebugging) editor.GetString("Press any key to Finish and Close...");
            // userPrompt pauses after every drawing, including the last one, before that drawing
            // is closed.
            if (userPrompt) editor.GetString("\nPress any key to continue to next drawing");
            // This closes whichever document is active, which is expected to be the drawing opened
            // above, and discards its layout changes.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();

            // An empty list means no sheet raised an exception; layouts skipped because another
            // plot was running do not show up.
            return plotSheetErrorDataList;
        }
        /// <summary>
        /// Walks the same paper-space layouts as PlotLayouts, making each one current. It writes
        /// TILEMODE, CVPORT and the current layout name before and after each switch, and does no
        /// plotting and no matching of registered entries. It always waits for input at the start
        /// and the end. An open failure is not caught here, and per-layout errors are only written
        /// to the command line.
        /// </summary>
        public void CycleLayouts(string drawingFilePath)
        {
            // close an open drawing since dwgs content could be identical and plotting a drawing will lock it from other processes
            if (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument != null)
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();
            }

            // The drawing is opened read-only and then taken back from MdiActiveDocument, so the
            // opened drawing must become the active one.
            Autodesk.AutoCAD.ApplicationServices.Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(drawingFilePath, true); // open dwg

            Document document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Editor editor = document.Editor;
            Database database = document.Database;
            Transaction transaction = database.TransactionManager.StartTransaction();

            using (document.LockDocument())
            {
                using (transaction)
                {
                    editor.WriteMessage("\n" + "*****************************************" + "\n");
                    editor.WriteMessage("\n" + "*** Drawing File: " + drawingFilePath + "\n");
                    editor.WriteMessage("\n" + "*****************************************" + "\n");

                    editor.GetString("Press any key to Begin...");

                    BlockTable blockTable = (BlockTable)transaction.GetObject(database.BlockTableId, OpenMode.ForRead);

                    foreach (ObjectId objectId in blockTable)
                    {
                        BlockTableRecord blockTableRecord = (BlockTableRecord)transaction.GetObject(objectId, OpenMode.ForRead);

                        // Uses the same filter as PlotLayouts: every layout block except model
                        // space.
                        if ((blockTableRecord.IsLayout) && blockTableRecord.Name.ToUpper() != BlockTableRecord.ModelSpace.ToUpper())
                        {
                            try
                            {
                                Layout layout = (Layout)transaction.GetObject(blockTableRecord.LayoutId, OpenMode.ForRead);
                                editor.WriteMessage("\n" + "*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + "\n");
                                editor.WriteMessage("\n" + "*** Setting Current Layout to: " + layout.LayoutName + "\n");

                                // The null-conditional operator keeps a null system variable value
                                // from throwing; the message then shows nothing after the equals
                                // sign.
                                editor.WriteMessage("\n" + "*** TILEMODE = " + Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("TILEMODE")?.ToString() + "\n");
                                editor.WriteMessage("\n" + "*** CVPORT = " + Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT")?.ToString() + "\n");

                                // Printing TILEMODE and CVPORT on both sides of this switch shows
                                // what the layout change and the paper-space switch altered.
                                LayoutManager.Current.CurrentLayout = layout.LayoutName;
                                editor.WriteMessage("\n" + "*** Switching to PaperSpace" + "\n");
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 0);   // force layout to show absolute plottingS
                                editor.SwitchToPaperSpace();                   // jump to paperspace for plot 

                                editor.WriteMessage("\n" + "*** TILEMODE = " + Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("TILEMODE")?.ToString() + "\n");
                                editor.WriteMessage("\n" + "*** CVPORT = " + Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CVPORT")?.ToString() + "\n");

                                editor.WriteMessage("\n" + "*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + "\n");
                                editor.WriteMessage("\n" + "*****************************************" + "\n");
                            }
                            catch (Exception ex)
                            {
                                // A failing layout is reported and the walk continues with the
                                // next one.
                                editor.WriteMessage("\n" + "*****************************************" + "\n");
                                editor.WriteMessage("\n*** ERROR ***\n");
                                editor.WriteMessage("\n" + ex.Message + "\n");
                                editor.WriteMessage("\n" + "*** Drawing File: " + drawingFilePath + "\n");
                                editor.WriteMessage("\n" + "*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + "\n");
                                editor.WriteMessage("\n" + "*****************************************" + "\n");
                            }
                        }
                    }

                    transaction.Commit();
                }
            }
            editor.GetString("Press any key to Finish and Close...");
            // The layout switches are discarded along with the drawing.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();
        }
    }
}
