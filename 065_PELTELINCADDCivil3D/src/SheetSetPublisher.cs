using PELTELIN.CADD.Civil3D.Core;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.EnterpriseServices;
using System.Diagnostics;
using System.IO;
using System.Xml.Serialization;
using System.Text;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Common.Xml;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.PlottingServices;
using Autodesk.AutoCAD.Geometry;

namespace PELTELIN.CADD.Civil3D
{
	/// <summary>
	/// COM-visible serviced component; callers reach it through ISheetSetPublisher by this GUID and
	/// ProgID, so changing either breaks existing registrations.
	/// </summary>
	[Guid("569AF8ED-B9CE-4CE9-9714-DE61C5AB688A")]
	[ProgId("PELTELIN.CADD.Civil3D.SheetSetPublisher")]
	[ClassInterface(ClassInterfaceType.None)]
	public class SheetSetPublisher : ServicedComponent, ISheetSetPublisher
	{
		/// <summary>
		/// Plots every drawing of every sheet set in order and merges all per-sheet failures into
		/// one result. An empty list at either level yields an empty error list, not an error.
		/// </summary>
		public ECSO_PlotErrorData PlotFiles(ECSO_PlotData plotFileData, bool userPrompt)
		{
			ECSO_PlotErrorData plotFileErrorsData = new ECSO_PlotErrorData();

			// The sheet set path is carried through to PlotLayouts but never used to open the
			// sheet set; only the drawing files listed under it are plotted.
			foreach (ECSO_PlotSheetSetFileData plotSheetSetFileData in plotFileData.PlotSheetSetFileDataList)
			{
				string sheetSetFilePath = plotSheetSetFileData.SheetSetFilePath;

				foreach(ECSO_PlotDrawingFileData plotDrawingFileData in plotSheetSetFileData.PlotDrawingFileDataList)
				{
					// This method may require a little longer to complete since it's making a call to plot.  So if it takes time
					// to complete the plot, it will be within the method itself.
					List<ECSO_PlotSheetErrorData> plotSheetErrorDataList = PlotLayouts(sheetSetFilePath, plotDrawingFileData, userPrompt);

					// Failures from earlier drawings stay in the result even when later drawings
					// fail too.
					plotFileErrorsData.PlotSheetErrorDataList.AddRange(plotSheetErrorDataList);
				}
			}
			return plotFileErrorsData;
		}

		/// <summary>
		/// Opens one drawing, plots each paper space layout that has a matching entry in
		/// PlotSheetDataList, then closes the drawing without saving. Returns one error entry per
		/// layout that failed validation or plotting, or a single entry when the drawing cannot be
		/// opened; layouts with no matching entry are skipped silently and are not reported.
		/// </summary>
		private List<ECSO_PlotSheetErrorData> PlotLayouts(string sheetSetFilePath, ECSO_PlotDrawingFileData plotDrawingFileData, bool userPrompt)
		{
			string drawingFilePath = plotDrawingFileData.DrawingFilePath;

			// Get the plot device name from the environment settings
			string plotDeviceName = PELTELINAutoCADEnvironment.PlotDeviceName;

			// Get the media name from the environment settings
			string mediaName = PELTELINAutoCADEnvironment.MediaName;

			//Tracks everything that does not successfully publish the PDF. The data gets sent back to the caller
			List<ECSO_PlotSheetErrorData> plotSheetErrorDataList = new List<ECSO_PlotSheetErrorData>();

			// Set PlotCount fix
			int plotCount = 1;

			// Set  UserPromptEnabled to true if you want to prompt the user
			// after every plot is attempted. Set it to false to process the
			// entire job at once.
			bool UserPromptEnabled = false;

			// See if we need to open the drawing file
			if (Application.DocumentManager.MdiActiveDocument != null)
			{
				// Any drawing already active is closed without saving, so unsaved changes in it
				// are lost before the requested drawing opens.
				Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();
			}

			// Open the drawing file
			try
			{
				Application.DocumentManager.Open(drawingFilePath, true);
			}
			catch (System.Exception ex)
			{
				ECSO_PlotSheetErrorData openErrorData = new ECSO_PlotSheetErrorData();
				openErrorData.PlotDeviceName = plotDeviceName;
				openErrorData.MediaName = mediaName;
				openErrorData.DrawingFilePath = drawingFilePath;
				openErrorData.ErrorMessage = ex.Message;
				openErrorData.MessageString = "Unable to Open Drawing: " + drawingFilePath;
				plotSheetErrorDataList.Add(openErrorData);
				return plotSheetErrorDataList;
			}

			// Relies on Open having made the new drawing the active document; the editor, database
			// and lock below all belong to it.
			Document doc = Application.DocumentManager.MdiActiveDocument;
			Editor ed = doc.Editor;
			Database db = doc.Database;

			// Start the main transaction for this drawing
			Transaction trans = db.TransactionManager.StartTransaction();

			// The lock is taken before the transaction is used and released after it is disposed,
			// since the plot runs while this drawing is being modified.
			using (doc.LockDocument())
			{
				using (trans)
				{
					if (UserPromptEnabled) ed.GetString("Press any key to Begin...");

					// For each layout, process the layout
					BlockTable bt = (BlockTable)trans.GetObject(db.BlockTableId, OpenMode.ForRead);
					// Walks every block table record; only layout records other than model space
					// are plotted, in block table order rather than tab order.
					foreach (ObjectId id in bt)
					{
						BlockTableRecord btr = (BlockTableRecord)trans.GetObject(id, OpenMode.ForRead);
						// Compared case-insensitively so that a model space record is skipped
						// however its name is cased.
						if (btr.IsLayout && (btr.Name.ToUpper() != BlockTableRecord.ModelSpace.ToUpper()))
						{
							// This instance is added to the plotSheetErrorDataList in the catch statement
							ECSO_PlotSheetData plotSheetData = new ECSO_PlotSheetData();

							try
							{
								// This is the layout that we need to plot
								Layout layout = (Layout)trans.GetObject(btr.LayoutId, OpenMode.ForRead);

								// Display the layout that we're going to work with
								ed.WriteMessage("\n*** layout.LayoutName: " + layout.LayoutName + " ***\n");

								// The first entry whose SheetLayoutName equals the layout name,
								// compared case-sensitively, wins; later duplicates are ignored.
								bool foundMenuItemMatch = false;
								foreach (ECSO_PlotSheetData tempPlotSheetData in plotDrawingFileData.PlotSheetDataList)
								{
									if (tempPlotSheetData.SheetLayoutName == layout.LayoutName)
									{
										plotSheetData.PlotFilePath = tempPlotSheetData.PlotFilePath;
										plotSheetData.SheetLayoutName = tempPlotSheetData.SheetLayoutName;
										// AllowPlotting is copied into the error report only; it
										// does not stop a matching layout from being plotted.
										plotSheetData.AllowPlotting = tempPlotSheetData.AllowPlotting;
										foundMenuItemMatch = true;
										break;
									}
								}

								if (foundMenuItemMatch)
								{
									// Set the current layout to the layout we're going to plot
									LayoutManager.Current.CurrentLayout = layout.LayoutName;

									//Set TILEMODE to 0 in PaperSpace Layouts
									Application.SetSystemVariable("TILEMODE", 0);
									
									// Switch to PaperSpace
									ed.SwitchToPaperSpace();

									// Build the PlotSettings to set for the plot
									//   First, get the PlotSettings object for the layout,
									//   Then, clone it into the plotSettings object we're
									//   going to set into the plot info.
									PlotSettings plotSettings = new PlotSettings(layout.ModelType);

									// Copy properties from our layout to
									// the plot settings
									plotSettings.CopyFrom(layout);

									// Assign the PlotInfo settings
									PlotInfo plotInfo = new PlotInfo();
									// The plot targets the layout's own ID, while the validated
									// PlotSettings below are applied as overrides on top of it.
									plotInfo.Layout = btr.LayoutId;

									// Update the PlotSettings for our purposes
									//   Any of these fields can be read from the plot settings!
									//   We're just setting the ones we know we're going to
									//   override so that we can be sure we've set what we
									//   wanted.
									PlotSettingsValidator PSV = PlotSettingsValidator.Current;
									// Extents with scale-to-fit and centering make each sheet fill
									// the configured media whatever the layout's own plot area and
									// scale are.
									PSV.SetPlotType(plotSettings, Autodesk.AutoCAD.DatabaseServices.PlotType.Extents);
									PSV.SetUseStandardScale(plotSettings, true);
									PSV.SetStdScaleType(plotSettings, StdScaleType.ScaleToFit);
									PSV.SetPlotCentered(plotSettings, true);
									// Throws if the device or media name from the environment is
									// not recognized, which sends the sheet to the validation
									// error path.
									PSV.SetPlotConfigurationName(plotSettings, plotDeviceName, mediaName);

									// Validate the plot info
									PlotInfoValidator plotInfoValidator = new PlotInfoValidator();
									// MatchEnabled lets the validator pick the closest media size
									// the device supports when the requested one does not match
									// exactly.
									plotInfoValidator.MediaMatchingPolicy = MatchingPolicy.MatchEnabled;   // sheet size to match plotter size
									plotInfo.OverrideSettings = plotSettings;
									// Validate must run before any plotting starts; it throws on
									// an invalid combination, and that is reported as a validation
									// error.
									plotInfoValidator.Validate(plotInfo);

									// Check to see if a plot is already in progress
									if (PlotFactory.ProcessPlotState == ProcessPlotState.NotPlotting)
									{
										// The engine plots one sheet per document and is disposed
										// after every layout, so each sheet becomes its own plot
										// job.
										PlotEngine pe = PlotFactory.CreatePublishEngine();
										using (pe) // dispose when done
										{
											// Create a Progress Dialog to provide info
											// and allow thej user to cancel
											PlotProgressDialog ppd = new PlotProgressDialog(false, 1, true);
											// Arguments: not a preview, one sheet, and the cancel
											// buttons are shown.
											using (ppd) // dispose the dialog when done
											{ // In a try/catch so we can always be sure to close the plot engine and progress dialog
												try
												{
													ppd.set_PlotMsgString(PlotMessageIndex.DialogTitle, "SheetSet Organizer Publish Job Progress");
													ppd.set_PlotMsgString(PlotMessageIndex.SheetName,
														" Now Processing Sheet: " + LayoutManager.Current.CurrentLayout + " (" + Path.GetFileName(drawingFilePath) + ")");

													ppd.set_PlotMsgString(PlotMessageIndex.CancelJobButtonMessage, "Cancel Job");
													ppd.set_PlotMsgString(PlotMessageIndex.CancelSheetButtonMessage, "Cancel Sheet");
													ppd.set_PlotMsgString(PlotMessageIndex.SheetSetProgressCaption, "Sheet Set Progress");
													ppd.set_PlotMsgString(PlotMessageIndex.SheetProgressCaption, "Sheet Progress");

													// Guards against the current layout having changed
													// after it was set above; without this check the
													// wrong tab would be plotted under this sheet's file
													// name.
													if (LayoutManager.Current.CurrentLayout != layout.LayoutName)
													{
														throw new System.Exception(
															"Post Validation Error: Current Layout Tab Changed!!!\n" +
															"The LayoutManager.Current.CurrentLayout is set to \"" + LayoutManager.Current.CurrentLayout + "\" " +
															"and should be set to \"" + layout.LayoutName + "\".\n\n");
													}
													int index = doc.Name.LastIndexOf("\\");
													string drawingFileName = doc.Name.Substring(index + 1);

													// Define some debug messages
													ed.WriteMessage("\n*** Start Plotting ***\n");
													ed.WriteMessage("\n*** Drawing File: " + drawingFilePath + " ***\n");
													ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + " ***\n");
													ed.WriteMessage("\n*** layout.LayoutName: " + layout.LayoutName + " ***\n");
													ed.WriteMessage("\n*** plotSheetData.SheetLayoutName: " + plotSheetData.SheetLayoutName + " ***\n");

													// Set up the progress dialog: Write messages, add a progress bar, etc.
													ppd.OnBeginPlot();
													ppd.IsVisible = true;

													// We'll be plotting a single document
													pe.BeginPlot(ppd, null);

													// Passing true with PlotFilePath writes the output
													// to that file instead of sending it to the device.
													pe.BeginDocument(plotInfo, doc.Name, null, 1, true, plotSheetData.PlotFilePath);
													ppd.OnBeginSheet();
													ppd.LowerSheetProgressRange = 0;
													ppd.UpperSheetProgressRange = 100;
													ppd.SheetProgressPos = 50;

													// Plot
													PlotPageInfo ppi = new PlotPageInfo();
													// The Begin and End calls must stay strictly nested
													// (plot, document, page, graphics); the engine
													// rejects calls out of that order.
													pe.BeginPage(ppi, plotInfo, true, null);
													
													// Tell the progress meter we're done
													ppd.SheetProgressPos = 100;

													// Plot
													pe.BeginGenerateGraphics(null);
													pe.EndGenerateGraphics(null);

													pe.EndPage(null);
													ppd.OnEndSheet();

													// Tell the plot engine we're done
													pe.EndDocument(null);
													ppd.OnEndPlot();
													pe.EndPlot(null);

													// Finish up the debug display
													ed.WriteMessage("\n*** End Plotting ***\n");
													// plotCount is incremented but never read.
													plotCount++;

													if (UserPromptEnabled) ed.GetString("Press any key to continue...");
												}
												catch (System.Exception ex)
												{
													// Errors raised while plotting are caught here and
													// reported as "Unable to Plot Sheet", kept apart
													// from validation failures caught further out.
													ECSO_PlotSheetErrorData plotSheetErrorData = new ECSO_PlotSheetErrorData();
													plotSheetErrorData.PlotDeviceName = plotDeviceName;
													plotSheetErrorData.MediaName = mediaName;
													plotSheetErrorData.DrawingFilePath = drawingFilePath;
													plotSheetErrorData.SheetLayoutName = plotSheetData.SheetLayoutName;
													plotSheetErrorData.PlotFilePath = plotSheetData.PlotFilePath;
													plotSheetErrorData.AllowPlotting = plotSheetData.AllowPlotting;
													plotSheetErrorData.ErrorMessage = ex.Message;
													plotSheetErrorData.MessageString = "Unable to Plot Sheet: " + plotSheetData.SheetLayoutName;
													plotSheetErrorDataList.Add(plotSheetErrorData);

													// Handle errors
													ed.WriteMessage("\n*** PLOTTING ERROR ***\n");
													ed.WriteMessage("\n" + ex.Message + "\n");
													ed.WriteMessage("\n*** Drawing File: " + drawingFilePath + " ***\n");
													ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + " ***\n");
													ed.WriteMessage("\n*** layout.LayoutName: " + layout.LayoutName + " ***\n");
													ed.WriteMessage("\n*** plotSheetData.SheetLayoutName: " + plotSheetData.SheetLayoutName + " ***\n");
													if (UserPromptEnabled) ed.GetString("Press any key to continue...");
												}
											}
										}
									}
									else
									{
										// Another plot is in progress.
										ed.WriteMessage("\nAnother plot is in progress.");
									}
								}
							}
							catch (System.Exception ex)
							{
								// Catches failures before or during validation, including a bad
								// device or media name and layout switching, and reports them as
								// "Unable to Validate Plot Layout Settings". A non-matching layout
								// cannot reach this point with empty data.
								ECSO_PlotSheetErrorData plotSheetErrorData = new ECSO_PlotSheetErrorData();
								plotSheetErrorData.PlotDeviceName = plotDeviceName;
								plotSheetErrorData.MediaName = mediaName;
								plotSheetErrorData.DrawingFilePath= drawingFilePath;
								plotSheetErrorData.SheetLayoutName = plotSheetData.SheetLayoutName;
								plotSheetErrorData.PlotFilePath = plotSheetData.PlotFilePath;
								plotSheetErrorData.AllowPlotting = plotSheetData.AllowPlotting;
								plotSheetErrorData.ErrorMessage = ex.Message;
								plotSheetErrorData.MessageString = "Unable to Validate Plot Layout Settings: " + plotSheetData.SheetLayoutName;
								plotSheetErrorDataList.Add(plotSheetErrorData);

								// Handle errors
								ed.WriteMessage("\n*** PLOT VALIDATION ERROR ***\n");
								ed.WriteMessage("\n" + ex.Message + "\n");
								ed.WriteMessage("\n*** Drawing File: " + drawingFilePath + " ***\n");
								ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + " ***\n");
								ed.WriteMessage("\n*** plotSheetData.SheetLayoutName: " + plotSheetData.SheetLayoutName + " ***\n");
								if (UserPromptEnabled) ed.GetString("Press any key to continue...");
							}
						}
					}

					// Tell the transaction we're done
					trans.Commit();
				}
			}
			if (UserPromptEnabled) ed.GetString("Press any key to Finish and Close...");
			// The caller's userPrompt pauses once per drawing. The local UserPromptEnabled is
			// hard-coded false, so it never pauses.
			if (userPrompt) ed.GetString("\nPress any key to continue to next drawing");
			// Changes made while plotting, such as the current layout and TILEMODE, are discarded
			// and never saved.
			Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();

			return plotSheetErrorDataList;
		}

		/// <summary>
		/// Interactive diagnostic: switches to each paper space layout in turn, logs TILEMODE and
		/// CVPORT before and after, and then closes the drawing without saving.
		/// </summary>
		public void CycleLayouts(string drawingFilePath)
		{
			// See if we need to open the drawing file
			if (Application.DocumentManager.MdiActiveDocument != null)
			{
				Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();
			}

			// Open the drawing file
			Application.DocumentManager.Open(drawingFilePath, true);

			Document doc = Application.DocumentManager.MdiActiveDocument;
			Editor ed = doc.Editor;
			Database db = doc.Database;

			// Start the main transaction for this drawing
			Transaction trans = db.TransactionManager.StartTransaction();
			using (doc.LockDocument())
			{
				using (trans)
				{
					ed.WriteMessage("\n*****************************************\n");
					ed.WriteMessage("\n*** Drawing File: " + drawingFilePath + "\n");
					ed.WriteMessage("\n*****************************************\n");
					// Blocks for input, so this cannot run unattended.
					ed.GetString("Press any key to Begin...");

					// For each layout, process the layout
					BlockTable bt = (BlockTable)trans.GetObject(db.BlockTableId, OpenMode.ForRead);
					foreach (ObjectId id in bt)
					{
						BlockTableRecord btr = (BlockTableRecord)trans.GetObject(id, OpenMode.ForRead);
						if (btr.IsLayout && (btr.Name.ToUpper() != BlockTableRecord.ModelSpace.ToUpper()))
						{
							try
							{
								// This is the layout that we need to plot
								Layout layout = (Layout)trans.GetObject(btr.LayoutId, OpenMode.ForRead);

								ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + "\n");
								ed.WriteMessage("\n*** Setting Current Layout to: " + layout.LayoutName + "\n");
								ed.WriteMessage("\n*** TILEMODE = " + Application.GetSystemVariable("TILEMODE") + "\n");
								ed.WriteMessage("\n*** CVPORT = " + Application.GetSystemVariable("CVPORT") + "\n");

								// Set the current layout to the layout we're going to plot
								LayoutManager.Current.CurrentLayout = layout.LayoutName;

								ed.WriteMessage("\n*** Switching to PaperSpace\n");
								Application.SetSystemVariable("TILEMODE", 0);
								ed.SwitchToPaperSpace();

								ed.WriteMessage("\n*** TILEMODE = " + Application.GetSystemVariable("TILEMODE") + "\n");
								ed.WriteMessage("\n*** CVPORT = " + Application.GetSystemVariable("CVPORT") + "\n");
								ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + "\n");
								ed.WriteMessage("\n*****************************************\n");
							}
							catch (System.Exception ex)
							{
								ed.WriteMessage("\n*****************************************\n");
								ed.WriteMessage("\n*** ERROR ***\n");
								ed.WriteMessage("\n" + ex.Message + "\n");
								ed.WriteMessage("\n*** Drawing File: " + drawingFilePath + "\n");
								ed.WriteMessage("\n*** LayoutManager.Current.CurrentLayout: " + LayoutManager.Current.CurrentLayout + "\n");
								ed.WriteMessage("\n*****************************************\n");
							}
						}
					}
					trans.Commit();
				}
			}
			ed.GetString("Press any key to Finish and Close...");
			Application.DocumentManager.MdiActiveDocument.CloseAndDiscard();
		}
	}
}
