/*
 * Defines three AutoCAD commands that find a drawing's paper space layouts through its block
 * table; two of them drive the plot engine to write plot files to disk. mplot plots every layout
 * of the active drawing as pages of one document: it calls BeginPlot and BeginDocument once, runs
 * BeginPage through EndPage for each layout, then calls EndDocument and EndPlot. plotLayouts
 * closes the active drawing, opens a fixed drawing read-only and plots only the layouts listed in
 * an ECSO_PlotDrawingFileData, each as its own plot job, recording failures as
 * ECSO_PlotSheetErrorData. cycleLayouts opens a drawing the same way and only makes each layout
 * current, logging viewport state.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using AcApplication = Autodesk.AutoCAD.ApplicationServices.Application;
using Exception = Autodesk.AutoCAD.Runtime.Exception;
using Oid = Autodesk.AutoCAD.DatabaseServices.ObjectId;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.PlottingServices;
using Autodesk.AutoCAD.Runtime;
using System.IO;
using acPlotFac = Autodesk.AutoCAD.PlottingServices.PlotFactory;


namespace PELTELIN.CADD.Civil3D.Core
{
    /// <summary>
    /// Holds only static command handlers, which AutoCAD finds through their CommandMethod
    /// attributes; the class has no fields, so no state is kept between commands.
    /// </summary>
    public class PlottingCommands
    {
      
        /// <summary>
        /// Without the Session flag this runs in the active document's context, where AutoCAD locks
        /// the document for the command, so no explicit LockDocument is used here.
        /// </summary>
        [CommandMethod("mplot")]
        public static void MultiSheetPlot()
        {
            // Get the current document and database
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = doc.Editor;
            Database db = doc.Database;

            // Start a transaction
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                // Every object in this command is opened ForRead, so the transaction is only
                // disposed at the end and never committed.
                BlockTable blockTable = (BlockTable)trans.GetObject(
                    db.BlockTableId, OpenMode.ForRead);
                // One PlotInfo and one validator serve all sheets; each pass overwrites
                // pinfo.Layout and pinfo.OverrideSettings before validating again.
                PlotInfo pinfo = new PlotInfo();
                PlotInfoValidator piv = new PlotInfoValidator();
                piv.MediaMatchingPolicy = MatchingPolicy.MatchEnabled;
                // Plotting starts only when no other plot job is running in the process; otherwise
                // the else branch just reports it.
                if (PlotFactory.ProcessPlotState == ProcessPlotState.NotPlotting)
                {
                    // The publish engine lets several pages go into one output document; the using
                    // block disposes it after EndPlot.
                    PlotEngine pe = PlotFactory.CreatePublishEngine();
                    using (pe)
                    {
                        // Create a Progress Dialog to provide info
                        // and allow thej user to cancel
                        ObjectIdCollection layoutsToPlot = new ObjectIdCollection();
                        // This first pass collects the layout records so the sheet count is known
                        // before the progress dialog is built and so the final page can be
                        // flagged.
                        foreach (Oid blkRecId in blockTable)
                        {
                            BlockTableRecord btr = (BlockTableRecord)trans.GetObject(
                                blkRecId, OpenMode.ForRead);
                            // IsLayout is also true for model space, so that record is dropped by
                            // a case-insensitive name test: *Model_Space upper-cases to the same
                            // text as BlockTableRecord.ModelSpace and is skipped.
                            if (btr.IsLayout && btr.Name.ToUpper() !=
                                BlockTableRecord.ModelSpace.ToUpper())
                            {
                                layoutsToPlot.Add(blkRecId);
                            }
                        }
                        // Arguments: not a preview, one sheet per collected layout, and a Cancel
                        // Sheet button shown.
                        PlotProgressDialog ppd = new PlotProgressDialog(false,
                            layoutsToPlot.Count, true);
                        using (ppd)
                        {
                            // One-based counter: a value of 1 triggers the one-time BeginPlot and
                            // BeginDocument setup, and equality with the layout count marks the
                            // final page.
                            int sheetNumber = 1;
                            foreach (Oid id in layoutsToPlot)
                            {
                                // Create our PlotSettings object from the 
                                // layout's PlotConfiguration
                                BlockTableRecord btr =
                                    (BlockTableRecord)trans.GetObject(
                                    id, OpenMode.ForRead);
                                Layout layout =
                                   (Layout)trans.GetObject(
                                   btr.LayoutId, OpenMode.ForRead);
                                // A new PlotSettings copied from the layout, so the changes below
                                // affect only this plot and not the layout's stored settings.
                                PlotSettings ps =
                                    new PlotSettings(layout.ModelType);
                                ps.CopyFrom(layout);
                                // The PlotSettingsValidator helps create a valid 
                                // PlotSettings object
                                PlotSettingsValidator psv =
                                    PlotSettingsValidator.Current;
                                // We'll plot the extents, centered and scaled to fit
                                // Set various properties using the appropriate
                                // PlotSettingsValidator method
                                psv.SetPlotType(ps,
                                    Autodesk.AutoCAD.DatabaseServices.PlotType.Extents);
                                // ScaleToFit is a standard scale type, so standard scale is
                                // switched on with it; together with Extents and centering, each
                                // layout's drawn extents are fitted to the sheet and centred on
                                // it.
                                psv.SetUseStandardScale(ps, true);
                                psv.SetStdScaleType(ps, StdScaleType.ScaleToFit);
                                psv.SetPlotCentered(ps, true);
                                // We'll use the standard DWF PC3, as it supports
                                // multiple sheets
                                // Set various properties using the appropriate
                                // PlotSettingsValidator method
                                psv.SetPlotConfigurationName(ps,
                                       "DWFx ePlot (XPS Compatible).pc3",
                                       "ANSI_A_(8.50_x_11.00_Inches)");
                                // We need a PlotInfo object
                                // linked to the layout
                                pinfo.Layout = btr.LayoutId;
                                // Make the layout is the current one (apparently needed)
                                LayoutManager.Current.CurrentLayout = layout.LayoutName;
                                // Make sure the DWF PC3 - with its currently chosen
                                // paper size - is a valid device for our PlotSettings
                                // object.
                                pinfo.OverrideSettings = ps;
                                // Use the PlotInfoValidator to validate the PlotInfo object
                                piv.Validate(pinfo);
                                // Let's start the plot, at last
                                // We'll be plotting a single document
                                if (sheetNumber == 1)
                                {
                                    // Modify the PlotProgressDialog message strings
                                    // Note that we don't want to over-ride the
                                    // second string or
                                    // most of the sheet information will
                                    // not be displayed
                                    ppd.set_PlotMsgString(
                                           PlotMessageIndex.DialogTitle,
                                           "Custom Plot Progress");
                                    ppd.set_PlotMsgString(
                                           PlotMessageIndex.CancelJobButtonMessage,
                                           "Cancel Job");
                                    ppd.set_PlotMsgString(
                                           PlotMessageIndex.CancelSheetButtonMessage,
                                           "Cancel Sheet");
                                    ppd.set_PlotMsgString(
                                           PlotMessageIndex.SheetSetProgressCaption,
                                           "Sheet Set Progress");
                                    ppd.set_PlotMsgString(
                                           PlotMessageIndex.SheetProgressCaption,
                                           "Sheet Progress");
                                    // Set the plot progress range
                                    ppd.LowerPlotProgressRange = 0;
                                    ppd.UpperPlotProgressRange = 100;
                                    ppd.PlotProgressPos = 0;
                                    // Display the Dialog
                                    ppd.OnBeginPlot();
                                    ppd.IsVisible = true;
                                    // BeginPlot and BeginDocument run only on the first sheet, so
                                    // every later layout becomes one more page of the same output
                                    // file.
                                    pe.BeginPlot(ppd, null);
                                    // The document name is the drawing's name; one copy is sent to
                                    // a file at the given fixed location instead of to a printer.
                                    pe.BeginDocument(pinfo, doc.Name, null, 1, true, "c:\\Temp\\test-multi-sheet");
                                }
                                // Display information about the current plot
                                ppd.StatusMsgString =
                                "Plotting " +
                                doc.Name.Substring(
                                doc.Name.LastIndexOf("\\") + 1) +
                                " - sheet " + sheetNumber.ToString() +
                                " of " + layoutsToPlot.Count.ToString();
                                // Set the sheet progress range
                                ppd.OnBeginSheet();
                                ppd.LowerSheetProgressRange = 0;
                                ppd.UpperSheetProgressRange = 100;
                                ppd.SheetProgressPos = 0;
                                // Plot the first sheet/layout
                                PlotPageInfo ppi = new PlotPageInfo();
                                // The page is marked as the last one only on the final pass of
                                // this loop.
                                pe.BeginPage(ppi, pinfo, sheetNumber == layoutsToPlot.Count, null);
                                // The page's graphics are generated between these calls; the
                                // progress positions 50 and 100 only update the display around
                                // that work.
                                pe.BeginGenerateGraphics(null);
                                ppd.SheetProgressPos = 50;
                                pe.EndGenerateGraphics(null);
                                // Finish the sheet
                                pe.EndPage(null);
                                ppd.SheetProgressPos = 100;
                                ppd.OnEndSheet();
                                // Incremented after each page so later passes skip the first-sheet
                                // setup and the last-page test stays in step with layoutsToPlot.
                                sheetNumber++;
                            }
                            // Finish the document
                            pe.EndDocument(null);
                            //
                            // Reset the progress dialog
                            //
                            ppd.PlotProgressPos = 100;
                            // The output document is closed before the dialog and then the plot
                            // job are ended, in the reverse order of how they were begun.
                            ppd.OnEndPlot();
                            pe.EndPlot(null);
                        }
                    }
                }
                else
                {
                    // Reached when ProcessPlotState is anything other than NotPlotting; nothing is
                    // plotted and the command ends after the message.
                    ed.WriteMessage(
                        "\nAnother plot is in progress.");
                }
            }
        }


        /// <summary>
        /// The Session flag runs the command in the application context, which is what lets it
        /// close the active document and open another; in that context the document must be locked
        /// explicitly, as done below.
        /// </summary>
        [CommandMethod("plotLayouts", CommandFlags.NoBlockEditor | CommandFlags.Session)]
        public static void PlotLayouts()
        {
            // The drawing path and the sheet list are fixed in code; only layouts whose names
            // appear in this list are plotted, each to its own file.
            ECSO_PlotDrawingFileData drawingFileData = new ECSO_PlotDrawingFileData(@"C:\e\AutoCAD Projects\222333444455\roadway\PLANRD1.dwg");
            // Add the sheetSet's DSD File PlotData to the drawingFileData.SheetDataDict Dictionary
            drawingFileData.PlotSheetDataList.Add(new ECSO_PlotSheetData("1 ROADWAY PLANS", @"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS1", true));
            drawingFileData.PlotSheetDataList.Add(new ECSO_PlotSheetData("2 ROADWAY PLANS", @"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS2", true));
            drawingFileData.PlotSheetDataList.Add(new ECSO_PlotSheetData("3 ROADWAY PLANS", @"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS3", true));
            drawingFileData.PlotSheetDataList.Add(new ECSO_PlotSheetData("4 ROADWAY PLANS", @"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS4", true));
            drawingFileData.PlotSheetDataList.Add(new ECSO_PlotSheetData("5 ROADWAY PLANS", @"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS5", true));
            drawingFileData.PlotSheetDataList.Add(new ECSO_PlotSheetData("6 ROADWAY PLANS", @"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS6", true));
            drawingFileData.PlotSheetDataList.Add(new ECSO_PlotSheetData("7 ROADWAY PLANS", @"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS7", true));
            drawingFileData.PlotSheetDataList.Add(new ECSO_PlotSheetData("8 ROADWAY PLANS", @"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS8", true));
            drawingFileData.PlotSheetDataList.Add(new ECSO_PlotSheetData("9 ROADWAY PLANS", @"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS9", true));
            drawingFileData.PlotSheetDataList.Add(new ECSO_PlotSheetData("10 ROADWAY PLANS", @"C:\e\AutoCAD Projects\222333444455\roadway\eng_data\PLANS10", true));

            String DrawingFilePath = drawingFileData.DrawingFilePath;

            // Both catch blocks below append one ECSO_PlotSheetErrorData per failed layout,
            // holding the device, media, file paths and the error message.
            List<ECSO_PlotSheetErrorData> SheetPlotErrors = new List<ECSO_PlotSheetErrorData>();
            int sheetNumber = 1;

            // Any active drawing is closed and its unsaved changes are discarded before the target
            // drawing is opened; with no active drawing this step is skipped.
            if (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument != null)
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();
            }
            // The second argument opens the drawing read-only; it becomes the active document that
            // the next lines read.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(DrawingFilePath, true);


            Document doc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = doc.Editor;
            Database db = doc.Database;

            // Start a transaction
            using (DocumentLock lockAccess = doc.LockDocument())
            {
                using (Transaction trans = db.TransactionManager.StartTransaction())
                {
                    ed.WriteMessage("\n*****************************************\n");
                    ed.WriteMessage("\n*** Drawing File: " + DrawingFilePath + "\n");
                    ed.WriteMessage("\n*****************************************\n");

                    // Pauses for user input before any layout is processed; whatever is typed is
                    // ignored.
                    ed.GetString("Press any key to Begin...");

                    BlockTable blockTable = (BlockTable)trans.GetObject(db.BlockTableId, OpenMode.ForRead);

                    Oid blkRecId;
                                                 
                    // Records are visited in block table order; an AutoCAD error on one layout is
                    // logged and recorded, and the loop goes on to the next record.
                    foreach (Oid blkRecId2 in blockTable)
                    {
                        blkRecId = blkRecId2;


                        BlockTableRecord btr = (BlockTableRecord)trans.GetObject(blkRecId, OpenMode.ForRead);
                        if (btr.IsLayout && btr.Name.ToUpper() != BlockTableRecord.ModelSpace.ToUpper())
                        {
                            // Created before the try so both catch blocks can report its fields;
                            // if the failure comes before a match, they still hold whatever the
                            // parameterless constructor set.
                            ECSO_PlotSheetData plotSheetData = new ECSO_PlotSheetData();
                            try
                            {
                                Layout layout =  (Layout)trans.GetObject(btr.LayoutId, OpenMode.ForRead);
                                ed.WriteMessage("\n*** PROCESSING LAYOUT ***\n");
                                ed.WriteMessage("\n*** layout.LayoutName: " + layout.LayoutName + " ***\n"); 

                                bool foundLayoutInSheetSetPlotData = false;
                                // Linear search that stops at the first entry with the same layout
                                // name and copies its path, name and flag; a later duplicate name
                                // in the list is never used.
                                foreach (ECSO_PlotSheetData PlotSheetData in drawingFileData.PlotSheetDataList)
                                {
                                    if (PlotSheetData.SheetLayoutName == layout.LayoutName)
                                    {
                                        plotSheetData.PlotFilePath = PlotSheetData.PlotFilePath;
                                        plotSheetData.SheetLayoutName = PlotSheetData.SheetLayoutName;
                                        plotSheetData.AllowPlotting = PlotSheetData.AllowPlotting;
                                        foundLayoutInSheetSetPlotData = true;
                                        break;
                                    }
                                }

                                // Layouts with no matching entry fall into this empty branch and
                                // are not plotted.
                                if (false == foundLayoutInSheetSetPlotData)
                                {
                                }
                                else
                                { 
                                    // The current layout, TILEMODE and CVPORT are written before
                                    // and after the switch below so its effect can be checked on
                                    // the command line.
                                    ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + Autodesk.AutoCAD.DatabaseServices.LayoutManager.Current.CurrentLayout + "\n");

                                    ed.WriteMessage("\n*** Setting Current Layout to: " + layout.LayoutName + "\n");
                                    ed.WriteMessage("\n*** TILEMODE = " + Application.GetSystemVariable("TILEMODE") + "\n");
                                    ed.WriteMessage("\n*** CVPORT = " + Application.GetSystemVariable("CVPORT") + "\n");

                                    // The layout is made current before plotting, so the plot and
                                    // the SheetName message below refer to this layout.
                                    Autodesk.AutoCAD.DatabaseServices.LayoutManager.Current.CurrentLayout = layout.LayoutName;

                                    ed.WriteMessage("\n*** Switching to PaperSpace\n");
                                    // TILEMODE 0 shows the layout tabs instead of model space, and
                                    // SwitchToPaperSpace leaves any floating model space viewport,
                                    // so paper space is active for the plot.
                                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 0);
                                    ed.SwitchToPaperSpace();

                                    ed.WriteMessage("\n*** TILEMODE = " + Application.GetSystemVariable("TILEMODE") + "\n");
                                    ed.WriteMessage("\n*** CVPORT = " + Application.GetSystemVariable("CVPORT") + "\n");
                                    ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + Autodesk.AutoCAD.DatabaseServices.LayoutManager.Current.CurrentLayout + "\n");
                                    ed.WriteMessage("\n*****************************************\n");


                                    // Create our PlotSettings object from the
                                    // layout's PlotConfiguration
                                    PlotSettings layoutPlotSettings = new PlotSettings(layout.ModelType);
                                    layoutPlotSettings.CopyFrom(layout);
                                    // The PlotInfo object overrules the layout's PlotConfiguration
                                    // for the plot
                                    PlotInfo pinfo = new PlotInfo();
                                    // Links the plot to this layout; the overrides set below apply
                                    // to this plot only, not to the layout saved in the drawing.
                                    pinfo.Layout = btr.LayoutId;

                                    // We need to link the PlotInfo to the layout
                                    // The PlotSettingsValidator helps create a valid PlotSettings object
                                    PlotSettingsValidator pltSetVld = PlotSettingsValidator.Current;

                                    // We'll plot the extents, centered and scaled to fit
                                    pltSetVld.SetPlotType(layoutPlotSettings, Autodesk.AutoCAD.DatabaseServices.PlotType.Extents);
                                    pltSetVld.SetUseStandardScale(layoutPlotSettings, true);
                                    pltSetVld.SetStdScaleType(layoutPlotSettings, StdScaleType.ScaleToFit);
                                    pltSetVld.SetPlotCentered(layoutPlotSettings, true);
                                    
                                    // Device and media names come from PELTELINAutoCADEnvironment
                                    // and are also copied into every error entry, so a failure can
                                    // be traced to the configuration used.
                                    pltSetVld.SetPlotConfigurationName(layoutPlotSettings, PELTELINAutoCADEnvironment.PlotDeviceName, PELTELINAutoCADEnvironment.MediaName);


                                    // A new validator is used for each layout. When the settings
                                    // can't be used, Validate throws an AutoCAD exception, which
                                    // the outer catch records as "Unable to Validate Sheet
                                    // Settings".
                                    PlotInfoValidator pltInfoVld = new PlotInfoValidator();
                                    pltInfoVld.MediaMatchingPolicy = MatchingPolicy.MatchEnabled;
                                    pinfo.OverrideSettings = layoutPlotSettings;
                                    pltInfoVld.Validate(pinfo);


                                    // Let's start the plot, at last
                                    if (PlotFactory.ProcessPlotState == ProcessPlotState.NotPlotting)
                                    {
                                        // Each matched layout gets its own engine, progress dialog
                                        // and plot document, so every sheet is written to its own
                                        // file named by plotSheetData.PlotFilePath.
                                        PlotEngine pltEngn = PlotFactory.CreatePublishEngine();
                                        using (pltEngn)
                                        {
                                            // Create a Progress Dialog to provide info
                                            // and allow thej user to cancel
                                            PlotProgressDialog pltProgDlg = new PlotProgressDialog(false, 1, false);
                                            using (pltProgDlg)
                                            {
                                                // Errors raised while plotting are caught inside the
                                                // using blocks, so the dialog and engine are still
                                                // disposed, and the error is recorded as "Unable to
                                                // Plot Sheet".
                                                try
                                                {
                                                    //This line is the key - Note that "DialogTitle" still doesn't show the real drawing name
                                                    pltProgDlg.set_PlotMsgString(Autodesk.AutoCAD.PlottingServices.PlotMessageIndex.DialogTitle, "SheetSet Organizer Publish Job Progress");
                                                    // Combines the layout just made current with the
                                                    // drawing's file name, for example " Now Processing
                                                    // Sheet: 3 ROADWAY PLANS (plan.dwg)".
                                                    pltProgDlg.set_PlotMsgString(Autodesk.AutoCAD.PlottingServices.PlotMessageIndex.SheetName, " Now Processing Sheet: " + LayoutManager.Current.CurrentLayout + " (" + Path.GetFileName(DrawingFilePath) + ")");
                                                    pltProgDlg.set_PlotMsgString(Autodesk.AutoCAD.PlottingServices.PlotMessageIndex.SheetProgressCaption, "Sheet Progress");

                                                    // The text after the last backslash of doc.Name, or
                                                    // the whole name when it has none.
                                                    int index = doc.Name.LastIndexOf("\\");
                                                    String docTitle = doc.Name.Substring(index + 1);
                                                    ed.WriteMessage("\n*** PLOTTING ***\n");
                                                    ed.WriteMessage("\n*** Drawing File: " + DrawingFilePath + " ***\n");
                                                    ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + " ***\n");
                                                    ed.WriteMessage("\n*** layout.LayoutName: " + layout.LayoutName + " ***\n");
                                                    ed.WriteMessage("\n*** plotSheetData.SheetLayoutName: " + plotSheetData.SheetLayoutName + " ***\n");

                                                    pltProgDlg.OnBeginPlot();
                                                    pltProgDlg.IsVisible = true;

                                                    pltEngn.BeginPlot(pltProgDlg, null);
                                                    // Unlike mplot, the document is begun and ended for
                                                    // this one layout, and the output file name comes
                                                    // from the matched sheet entry.
                                                    pltEngn.BeginDocument(pinfo, doc.Name, null, 1, true, plotSheetData.PlotFilePath);

                                                    // Set the sheet progress range
                                                    pltProgDlg.OnBeginSheet();
                                                    pltProgDlg.LowerSheetProgressRange = 0;
                                                    pltProgDlg.UpperSheetProgressRange = 100;
                                                    pltProgDlg.SheetProgressPos = 50;

                                                    // Plot the first sheet/layout
                                                    PlotPageInfo pageinfo = new PlotPageInfo();
                                                    // True marks this page as the last, since each plot
                                                    // document here holds a single sheet.
                                                    pltEngn.BeginPage(pageinfo, pinfo, true, null);
                                                    pltProgDlg.SheetProgressPos = 100;
                                                    pltEngn.BeginGenerateGraphics(null);
                                                    pltEngn.EndGenerateGraphics(null);

                                                    // Finish the sheet
                                                    pltEngn.EndPage(null);
                                                    pltProgDlg.OnEndSheet();

                                                    // Finish the document
                                                    pltEngn.EndDocument(null);

                                                    // Page, then document, then plot job are ended,
                                                    // mirroring the order in which they were begun.
                                                    pltProgDlg.OnEndPlot();
                                                    pltEngn.EndPlot(null);

                                                    sheetNumber++;

                                                }
                                                catch (Exception ex)
                                                {
                                                    // Logs the failure to the command line, then stores
                                                    // a full error entry; the layout loop continues with
                                                    // the next record.
                                                    ed.WriteMessage("\n*** ERROR ***\n");
                                                    ed.WriteMessage("\n" + ex.Message + "\n");
                                                    ed.WriteMessage("\n*** Drawing File: " + DrawingFilePath + " ***\n");
                                                    ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + " ***\n");
                                                    ed.WriteMessage("\n*** layout.LayoutName: " + layout.LayoutName + " ***\n");
                                                    ed.WriteMessage("\n*** plotSheetData.SheetLayoutName: " + plotSheetData.SheetLayoutName + " ***\n");
                                                    // Same fields as the outer catch; only MessageString
                                                    // differs, which tells a plotting failure apart from
                                                    // a setup or validation failure.
                                                    ECSO_PlotSheetErrorData SheetPlotError = new ECSO_PlotSheetErrorData();
                                                    SheetPlotError.PlotDeviceName = PELTELINAutoCADEnvironment.PlotDeviceName;
                                                    SheetPlotError.MediaName = PELTELINAutoCADEnvironment.MediaName;
                                                    SheetPlotError.DrawingFilePath = DrawingFilePath;
                                                    SheetPlotError.SheetLayoutName = plotSheetData.SheetLayoutName;
                                                    SheetPlotError.PlotFilePath = plotSheetData.PlotFilePath;
                                                    SheetPlotError.AllowPlotting = plotSheetData.AllowPlotting;
                                                    SheetPlotError.ErrorMessage = ex.Message;
                                                    SheetPlotError.MessageString = "Unable to Plot Sheet: " + plotSheetData.SheetLayoutName;
                                                    SheetPlotErrors.Add(SheetPlotError);
                                                }
                                            }

                                        }
                                    }
                                    else
                                    {
                                        ed.WriteMessage("\nAnother plot is in progress.");
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                // Catches AutoCAD errors from fetching the layout, switching
                                // layouts, building the plot settings or validating them;
                                // layout.LayoutName isn't logged here because layout is declared
                                // inside the try.
                                ed.WriteMessage("\n*** ERROR ***\n");
                                ed.WriteMessage("\n" + ex.Message + "\n");
                                ed.WriteMessage("\n*** Drawing File: " + DrawingFilePath + " ***\n");
                                ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + " ***\n");
                                ed.WriteMessage("\n*** plotSheetData.SheetLayoutName: " + plotSheetData.SheetLayoutName + " ***\n");
                                ECSO_PlotSheetErrorData SheetPlotError = new ECSO_PlotSheetErrorData();
                                SheetPlotError.PlotDeviceName = PELTELINAutoCADEnvironment.PlotDeviceName;
                                SheetPlotError.MediaName = PELTELINAutoCADEnvironment.MediaName;
                                SheetPlotError.DrawingFilePath = DrawingFilePath;
                                SheetPlotError.SheetLayoutName = plotSheetData.SheetLayoutName;
                                SheetPlotError.PlotFilePath = plotSheetData.PlotFilePath;
                                SheetPlotError.AllowPlotting = plotSheetData.AllowPlotting;
                                SheetPlotError.ErrorMessage = ex.Message;
                                SheetPlotError.MessageString = "Unable to Validate Sheet Settings: " + plotSheetData.SheetLayoutName;
                                SheetPlotErrors.Add(SheetPlotError);
                            }
                        }

                    }

                    // Commit ends the transaction; the drawing is read-only and is closed without
                    // saving below, so nothing is written back to it.
                    trans.Commit();

                }
            }
             
            // Runs after the lock and transaction are released and waits for input, so the log can
            // be read before the drawing closes.
            ed.GetString("Press any key to Finish and Close...");


            // Closes whichever document is active now, normally the one opened above, and discards
            // its changes.
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();


        }

        /// <summary>
        /// Uses the same open and layout-walking steps as plotLayouts but plots nothing: it only
        /// makes each paper space layout current and logs TILEMODE, CVPORT and the current layout
        /// before and after.
        /// </summary>
        [CommandMethod("cycleLayouts", CommandFlags.NoBlockEditor | CommandFlags.Session)]
        public static void CycleLayouts()
        {
            // This fixed drawing is opened read-only after any active drawing has been closed and
            // its changes discarded.
            String DrawingFilePath = @"C:\e\My Projects\222333444455\roadway\PLANRD1.dwg";

            if (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument != null)
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();
            }
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(DrawingFilePath, true);

            Document doc = Application.DocumentManager.MdiActiveDocument;
            Editor ed = doc.Editor;
            Database db = doc.Database;

            // Start a transaction
            using (DocumentLock lockAccess = doc.LockDocument())
            {
                using (Transaction trans = db.TransactionManager.StartTransaction())
                {
                    ed.WriteMessage("\n*****************************************\n");
                    ed.WriteMessage("\n*** Drawing File: " + DrawingFilePath + "\n");
                    ed.WriteMessage("\n*****************************************\n");

                    ed.GetString("Press any key to Begin...");

                    BlockTable blockTable = (BlockTable)trans.GetObject(
                        db.BlockTableId, OpenMode.ForRead);

                    Oid blkRecId;

                    // Same filter as the other commands: only layout records other than model
                    // space are processed.
                    foreach (Oid blkRecId2 in blockTable)
                    {
                        blkRecId = blkRecId2;


                        BlockTableRecord btr = (BlockTableRecord)trans.GetObject(blkRecId, OpenMode.ForRead);
                        if (btr.IsLayout && btr.Name.ToUpper() != BlockTableRecord.ModelSpace.ToUpper())
                        {
                            try
                            {
                                Layout layout = (Layout)trans.GetObject(btr.LayoutId, OpenMode.ForRead);
                                ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + "\n");

                                ed.WriteMessage("\n*** Setting Current Layout to: " + layout.LayoutName + "\n");
                                ed.WriteMessage("\n*** TILEMODE = " + Application.GetSystemVariable("TILEMODE") + "\n");
                                ed.WriteMessage("\n*** CVPORT = " + Application.GetSystemVariable("CVPORT") + "\n");

                                // Each pass makes one layout current and forces paper space, so
                                // when no error occurs the last layout in block table order is
                                // current after the loop.
                                Autodesk.AutoCAD.DatabaseServices.LayoutManager.Current.CurrentLayout = layout.LayoutName;

                                ed.WriteMessage("\n*** Switching to PaperSpace\n");
                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TILEMODE", 0);
                                ed.SwitchToPaperSpace();


                                ed.WriteMessage("\n*** TILEMODE = " + Application.GetSystemVariable("TILEMODE") + "\n");
                                ed.WriteMessage("\n*** CVPORT = " + Application.GetSystemVariable("CVPORT") + "\n");
                                ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + "\n");
                                ed.WriteMessage("\n*****************************************\n");
                            }
                            catch (Exception ex)
                            {
                                // An AutoCAD error on one layout is logged between separator
                                // lines, and the loop continues with the next record.
                                ed.WriteMessage("\n*****************************************\n");
                                ed.WriteMessage("\n*** ERROR ***\n");
                                ed.WriteMessage("\n" + ex.Message + "\n");
                                ed.WriteMessage("\n*** Drawing File: " + DrawingFilePath + "\n");
                                ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + "\n");
                                ed.WriteMessage("\n*****************************************\n");
                            }
                        }

                    }

                    // Nothing was changed; commit only ends the transaction before the lock is
                    // released.
                    trans.Commit();

                }
            }

            // Waits for input after the lock is released, then the next call closes the active
            // drawing without saving.
            ed.GetString("Press any key to Finish and Close...");


            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();


        }

    }
}
