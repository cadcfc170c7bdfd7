/*
 * Opens a project folder into the main form and builds the in-memory sheet data that the rest of
 * the form works from. Opening runs in one order: confirm closing any current project, get a root
 * path from a folder dialog or the recent list, check the folder, start AutoCAD through the
 * connector to extract sheet set data, then fill the sheet set list, signatory data, manifest data
 * and the master sheet list. All steps share the form fields projectRoot, masterProjectData,
 * masterSheetDataList, signedProjectFilesList and ssoManifestXMLData. A failed load closes the
 * project and restores the default controls. Helpers at the end flatten nested subsets, reset
 * composite keys, sort sheets by a column name and rename revised plot files.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;

using PELTELIN.CADD.Civil3D;
using PELTELIN.CADD.Civil3D.Connector;
using PELTELIN.CADD.Common;

namespace SheetSetOrganizer
{
	public partial class MainMenu : Form
	{
		#region Methods
		/// <summary>
		/// Turns off every project-dependent menu item and toolbar button, as well as user
		/// settings, legend and about. The open paths call this before loading so nothing can be
		/// started mid-load. On the paths shown, controls come back through
		/// EnableProjectLoadedControls after a successful load or EnableDefaultFormControls after a
		/// failed one.
		/// </summary>
		private void DisableMenuStripItems()
		{
			createProjectIndexXMLToolStripMenuItem.Enabled = false;
			createSheetIndexHTMLToolStripMenuItem.Enabled = false;
			createProjectPDFToolStripMenuItem.Enabled = false;
			createRevisionSheetNDXhtmToolStripMenuItem.Enabled = false;
			createRevisionProjectpdfToolStripMenuItem.Enabled = false;
			createRevisionpdfToolStripMenuItem.Enabled = false;

			viewSheetIndexHTMLToolStripMenuItem.Enabled = false;
			viewProjectPDFDocumentToolStripMenuItem.Enabled = false;
			viewRevisionSheetNDXReportToolStripMenuItem.Enabled = false;
			viewRevisionPDFToolStripMenuItem.Enabled = false;
			viewRevisionProjectpdfDocumentToolStripMenuItem.Enabled = false;

			refreshToolStripMenuItem.Enabled = false;
			allSheetsToolStripMenuItem.Enabled = false;
			plotMissingFilesToolStripMenuItem.Enabled = false;
			allOutofDateSheetsToolStripMenuItem.Enabled = false;
			sheetsBySheetSetToolStripMenuItem.Enabled = false;

			importForeignSheetsToolStripMenuItem.Enabled = false;
			editForeignSheetsToolStripMenuItem.Enabled = false;

			allSheetsReportToolStripMenuItem.Enabled = false;
			missingPlotFileReportToolStripMenuItem.Enabled = false;
			outOfDatePlotFileReportToolStripMenuItem.Enabled = false;
            userSettingsToolStripMenuItem.Enabled = false;
			legendToolStripMenuItem.Enabled = false;
			aboutToolStripMenuItem.Enabled = false;

			SheetNDXhtmToolBarButton.Enabled = false;
			ProjectIndexXmlToolBarButton.Enabled = false;
			ProjectPDFToolBarButton.Enabled = false;
			ForeignSheetsToolBarButton.Enabled = false;
			UnPlottedSheetsReportToolBarButton.Enabled = false;
		}

		/// <summary>
		/// An empty projectRoot means no project is open, so the confirmation prompt is skipped.
		/// Answering No returns before anything is disabled or closed. If CloseProject returns
		/// false, or the folder dialog is cancelled, the method returns without loading.
		/// </summary>
		private void OpenProject()
		{
			if (projectRoot != "")
			{
				DialogResult result = MessageBox.Show("Close Existing Project?", "Open Project", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
				if (result == DialogResult.Yes)
				{
					DisableMenuStripItems();
					if (CloseProject())
					{
						if (SelectProjectRootFolder())
						{
							// Repaints the form right away so the area behind the closed folder
							// dialog is redrawn before the long AutoCAD load begins.
							Refresh();
							if (LoadProject())
							{
								MessageBox.Show("Project: " + projectRoot + " Succesfully Loaded!", "Open Project", MessageBoxButtons.OK, MessageBoxIcon.Information);
							}
							else
							{
								// A failed load may have left partial state, so the project is
								// closed and the controls go back to the no-project layout.
								CloseProject();
								EnableDefaultFormControls();
							}
						}
					}
				}
			}
			else
			{
				DisableMenuStripItems();
				if (SelectProjectRootFolder())
				{
					Refresh();
					if (LoadProject())
					{
						MessageBox.Show("Project: " + projectRoot + " Succesfully Loaded!", "Open Project", MessageBoxButtons.OK, MessageBoxIcon.Information);
					}
					else
					{
						CloseProject();
						EnableDefaultFormControls();
					}
				}
			}
		}

		/// <summary>
		/// Works like OpenProject, but the root path comes from the recent-projects list instead of
		/// a dialog. The path is written into projectRoot without checking, so LoadProject is what
		/// reports a folder that no longer exists.
		/// </summary>
		private void OpenRecentProject(string projectRootDirectoryPath)
		{
			if (projectRoot != "")
			{
				DialogResult result = MessageBox.Show("Close Existing Project?", "Open Recent Project", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
				if (result == DialogResult.Yes)
				{
					DisableMenuStripItems();
					if (CloseProject())
					{
						projectRoot = projectRootDirectoryPath;
						if (LoadProject())
						{
							MessageBox.Show("Project: " + projectRoot + " Succesfully Loaded!", "Open Recent Project", MessageBoxButtons.OK, MessageBoxIcon.Information);
						}
						else
						{
							CloseProject();
							EnableDefaultFormControls();
						}
					}
				}
			}
			else
			{
				DisableMenuStripItems();
				projectRoot = projectRootDirectoryPath;
				if (LoadProject())
				{
					MessageBox.Show("Project: " + projectRoot + " Succesfully Loaded!", "Open Recent Project", MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
				else
				{
					CloseProject();
					EnableDefaultFormControls();
				}
			}
		}

		/// <summary>
		/// Returns true only when the user confirms a folder. Cancelling clears projectRoot to "",
		/// which the form treats as no project open. If an exception occurs, a message is shown,
		/// false is returned and projectRoot keeps its earlier value. The @ before
		/// projectLookupDirectory is only the C# identifier escape and does not change the value.
		/// </summary>
		private bool SelectProjectRootFolder()
		{
			bool retVal = false;

			try
			{
				folderBrowserDialog1.SelectedPath = @projectLookupDirectory;

				DialogResult result = folderBrowserDialog1.ShowDialog();
				if (result == DialogResult.OK)
				{
					projectRoot = folderBrowserDialog1.SelectedPath;
					retVal = true;
				}
				else
				{
					projectRoot = "";
				}
			}
			catch (Exception excep)
			{
				MessageBox.Show("Error: " + excep.Message, "Select Project Root Folder");
			}

			return retVal;
		}

		/// <summary>
		/// Runs the checks in a fixed order: folder exists, valid project structure, at least one
		/// non-template .dst file, then no read-only .dst file. The first check that fails shows
		/// its own error and returns false. Only after all checks pass is AutoCAD started, and
		/// retVal becomes true only when every later step finishes without throwing.
		/// </summary>
		private bool LoadProject()
		{
			bool retVal = false;
			try
			{
				if (Directory.Exists(projectRoot))
				{
					if (Utilities.IsValidProjectStructure(projectRoot))
					{
						if (ContainsSheetSetFiles(projectRoot))
						{
							if (SheetSetFilesNotReadOnly(projectRoot))
							{
								ExtractSheetSetFileData();

								// This sets the flag only. A highest revision of zero leaves
								// isRevisedProject with whatever value it already had.
								if (masterProjectData.HighestRevisionNumber > 0)
								{
									isRevisedProject = true;
								}

								PopulateDSTFilesListView();

								InitializeComponentsTreeView();

								// Signatory and manifest data must be loaded before
								// LoadMasterSheetDataList. That method reads
								// signedProjectFilesList to mark signed sheets, and
								// GetProjectSheetData reads ssoManifestXMLData for foreign sheets.
								LoadSignatoryXMLData();
								LoadSheetSetOrganizerManifestXMLData();

								LoadMasterSheetDataList();

								EnableProjectLoadedControls();

								UpdateMRUList();

								retVal = true;
							}
							else
							{
								MessageBox.Show("The property settings for one or more .dst file is currently set to READ-ONLY." +
								" Remove the READ-ONLY setting in order to successfully load the project.\n",
								"Load Project", MessageBoxButtons.OK, MessageBoxIcon.Error);
							}
						}
						else
						{
							MessageBox.Show("No .dst file(s) were found in this Project Directory." +
							" Please check your Project directory path and try again.\n",
							"Load Project", MessageBoxButtons.OK, MessageBoxIcon.Error);
						}
					}
					else
					{
						MessageBox.Show("Invalid Project Structure!\n\n"
						+ "Existing Projects must contain the following items:\n\n"
						+ "   * a \"\\_meta_info\\projectId.xml\" file.\n"
						+ "   * a \"\\_meta_info\\manifest.xml\" file.\n"
						+ "or\n"
						+ "   * a \"\\_meta_info\\ProjectPropertiesXXXXXX-X-X-X-XX.xml\" file.\n",
						"Load Project", MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
				}
				else
				{
					MessageBox.Show("Project Directory Not Found!\n\n"
					+ "Unable to locate the Project's Root Directory at:\n"
					+ "\"" + projectRoot + "\\\"",
					"Load Project", MessageBoxButtons.OK, MessageBoxIcon.Error);

					// The recent-projects list is refreshed both here, when the folder is missing,
					// and after a successful load.
					UpdateMRUList();
				}
			}
			catch (Exception excep)
			{
				MessageBox.Show("Unable to Load Project!\n\n" + "Error Message: " + excep.Message, "Load Project", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}

			return retVal;
		}

		/// <summary>
		/// Shows a busy form while the connector starts AutoCAD and reads the sheet sets under
		/// projectRoot into masterProjectData. If AutoCAD is already running, nothing is extracted
		/// and false is returned. Exceptions are shown to the user and also give false. The
		/// connector is disposed when the using block ends on every path.
		/// </summary>
		private bool ExtractSheetSetFileData()
		{
			bool retVal = false;

			using (BusyForm busyForm = new BusyForm("Initializing AutoCAD, Please wait...."))
			{
				busyForm.ShowProgressBar = true;
				try
				{
					using (ECSOAutoCADConnector ecso_AutoCAD_interface = new ECSOAutoCADConnector())
					{
						if (ecso_AutoCAD_interface.IsAutoCADAlreadyRunning())
						{
							busyForm.ShowProgressBar = false;
							busyForm.Dispose();

							MessageBox.Show("Running instance of AutoCAD Detected!\n\n" +
							"You must exit your existing AutoCAD Civil 3D session before you can continue.\n\n" +
							"Please save your work , shutdown AutoCAD, and try again.", "Running Instance Found", MessageBoxButtons.OK, MessageBoxIcon.Warning);
						}
						else
						{
							busyForm.DisplayText = "Starting AutoCAD Civil 3D, Please wait....";

							// The platform is chosen by exact string match. Any value other than
							// "Civil3D" or "AutoCAD" starts neither program, but extraction is
							// still attempted.
							if (PELTELINAutoCADEnvironment.CADDPlatform == "Civil3D")
							{
								ecso_AutoCAD_interface.StartAutoCADCivil3D();
							}
							else if (PELTELINAutoCADEnvironment.CADDPlatform == "AutoCAD")
							{
								ecso_AutoCAD_interface.StartAutoCAD();
							}

							busyForm.DisplayText = "Loading Project Data, Please wait....";
							masterProjectData = ecso_AutoCAD_interface.ExtractProjectDataFromAutoCAD(projectRoot);
							manualSortOrder = false;
							// The next revision is always one above the highest found. A highest
							// revision of 3 gives 4, and the label then reads "Current Revision #:
							// 3". A project with no revisions gets 1 and the label is hidden.
							nextAvailableRevisionNumber = masterProjectData.HighestRevisionNumber + 1;

							if (masterProjectData.HighestRevisionNumber > 0)
							{
								lblCurrentRevision.Text = "Current Revision #: " + masterProjectData.HighestRevisionNumber.ToString();
								lblCurrentRevision.Show();
								lblCurrentRevision.Enabled = true;
							}
							else
							{
								lblCurrentRevision.Text = "Current Revision #:";
								lblCurrentRevision.Hide();
								lblCurrentRevision.Enabled = false;
							}

							retVal = true;
						}
					}
				}
				catch (Exception excep)
				{
					excep.Message.ToString();
					busyForm.ShowProgressBar = false;
					busyForm.Dispose();

					MessageBox.Show("Unable to Extract Sheet Set File Data\n\n" + "Error: " + excep.Message + "\n\n" + "Please check Log File for further details.",
					"Extract SheetSet File Data", MessageBoxButtons.OK, MessageBoxIcon.Error);
					return retVal;
				}
			}
			return retVal;
		}

		/// <summary>
		/// Searches every subfolder with the pattern "*.dst*", so longer extensions that begin with
		/// dst also match. The method returns true at the first file whose name is not one of the
		/// six listed template names. Name matching is exact and case-sensitive. A folder that
		/// holds only "PELTELIN ROW.dst" returns false.
		/// </summary>
		private bool ContainsSheetSetFiles(string projectDirPath)
		{
			DirectoryInfo dirInfo = new DirectoryInfo(projectDirPath);
			FileInfo[] dstFiles = dirInfo.GetFiles("*.dst*", SearchOption.AllDirectories);

			foreach (FileInfo dstFile in dstFiles)
			{
				if (dstFile.Name != "PELTELIN ARCHTECTURAL.dst" &&
					dstFile.Name != "PELTELIN GEOLOGIST.dst" &&
					dstFile.Name != "PELTELIN LANDSCAPE ARCHITECT.dst" &&
					dstFile.Name != "PELTELIN MASTER SHEET SET TEMPLATE.dst" &&
					dstFile.Name != "PELTELIN ROW.dst" &&
					dstFile.Name != "PELTELIN SURVEYING.dst")
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Uses the same recursive search, but template files are not excluded, so a read-only
		/// template also blocks loading. If the file search throws, the error is shown and true is
		/// still returned.
		/// </summary>
		private bool SheetSetFilesNotReadOnly(string projectDirPath)
		{
			try
			{
				DirectoryInfo dirInfo = new DirectoryInfo(projectDirPath);
				FileInfo[] dstFiles = dirInfo.GetFiles("*.dst*", SearchOption.AllDirectories);

				foreach (FileInfo dstFile in dstFiles)
				{
					if (dstFile.IsReadOnly) return false;
				}
			}
			catch (Exception excep)
			{
				MessageBox.Show(excep.Message);
			}
			return true;
		}

		/// <summary>
		/// Rebuilds the list from scratch with one unchecked row per extracted sheet set. Each row
		/// has file name, directory and description subitems. A fixed "Foreign Sheets" row is
		/// always added last, pointing at the manifest file under _meta_info. Its Name, Tag and
		/// ImageKey are all "Foreign Sheets", so it can be found by that key. Columns are resized
		/// only after every row is added, so widths fit the widest content.
		/// </summary>
		private void PopulateDSTFilesListView()
		{
			ListViewItem lvItem = null;
			ListViewItem.ListViewSubItem subitem1 = null;
			ListViewItem.ListViewSubItem subitem2 = null;

			listViewDSTFiles.Items.Clear();
			foreach (ECSO_SheetSetData sheetSetData in masterProjectData.SheetSetDataList)
			{
				lvItem = new ListViewItem(sheetSetData.FileName);
				lvItem.Name = "FileName";
				lvItem.Checked = false;

				subitem1 = new ListViewItem.ListViewSubItem() { Text = sheetSetData.DirectoryPath, Name = "DirectoryPath" };
				subitem2 = new ListViewItem.ListViewSubItem() { Text = sheetSetData.Description, Name = "Description" };

				lvItem.SubItems.Add(subitem1);
				lvItem.SubItems.Add(subitem2);

				listViewDSTFiles.Items.Add(lvItem);
			}

			lvItem = new ListViewItem(" Foreign Sheets");
			lvItem.Tag = "Foreign Sheets";
			lvItem.ImageKey = "Foreign Sheets";
			lvItem.Name = "Foreign Sheets";
			lvItem.Checked = false;

			subitem1 = new ListViewItem.ListViewSubItem() { Text = projectRoot + "\\_meta_info\\SheetSetOrganizer.xml", Name = "DirectoryPath" };
			subitem2 = new ListViewItem.ListViewSubItem() { Text = "Contains all Foreign Sheets manually added to the project using the \"Add Foreign Sheet\" option off of the \"Corresponding Sheets\" right click context menu.", Name = "Description" };

			lvItem.SubItems.Add(subitem1);
			lvItem.SubItems.Add(subitem2);

			listViewDSTFiles.Items.Add(lvItem);

			listViewDSTFiles.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent);
			listViewDSTFiles.Refresh();
		}
 
		/// <summary>
		/// Clears both lists first, so signatory data from an earlier project never carries over.
		/// Each signed file URL is stored upper-cased so that it matches the upper-cased form built
		/// in LoadMasterSheetDataList.
		/// </summary>
		private void LoadSignatoryXMLData()
		{
            using (SignatoryXMLUtilities signatoryXMLUtilities = new SignatoryXMLUtilities())
			{
				List<string> signatoryXMLFilesList = signatoryXMLUtilities.GetSignatoryFilesList(projectRoot);
				
				signedProjectFilesList.Clear();
				signatoryXMLDataList.Clear();

				foreach (string signatoryFilePath in signatoryXMLFilesList)
				{
					SignatoryXMLData signatoryXMLData = signatoryXMLUtilities.DeserializeSignatoryXMLFile(signatoryFilePath);
					foreach (SignatoryXMLData.SignedFileXMLData signedFileData in signatoryXMLData.SignedFiles.SignedFileData)
					{
						signedProjectFilesList.Add(signedFileData.URL.ToUpper());
					}

					signatoryXMLDataList.Add(signatoryXMLData);
				}
			}
		}

		/// <summary>
		/// ssoManifestXMLData is replaced only when the manifest file exists. Without the file,
		/// whatever value the field already held stays in place, and GetProjectSheetData reads it.
		/// </summary>
		private void LoadSheetSetOrganizerManifestXMLData()
		{
			string ssoManifestFilePath = projectRoot + "\\_meta_info\\SheetSetOrganizer.xml";

			if (File.Exists(ssoManifestFilePath))
			{
				using (SSOManifestXMLUtilities ssoManifestXMLUtilities = new SSOManifestXMLUtilities())
				{
					ssoManifestXMLData = ssoManifestXMLUtilities.DeserializeSSOManifestXMLFile(ssoManifestFilePath);
				}
			}
		}

		/// <summary>
		/// Looks for DeltaNDX*.htm files in the root folder only, not in subfolders. If any exist,
		/// the revision create/view items are enabled and the original ones disabled. Otherwise it
		/// does the reverse and marks the status as "(Original)". Only numeric revision numbers
		/// count toward the highest value; for example "2", "A" and "5" give 5. If revision files
		/// exist but no numeric revision is above 0, the flag stays false and the status label is
		/// left unchanged.
		/// </summary>
		private void CheckForRevisionProject()
		{
			int highestRevisionNumber = 0;

			DirectoryInfo dirInfo = new DirectoryInfo(projectRoot);
			FileInfo[] ndxRevFiles = dirInfo.GetFiles("DeltaNDX*.htm");

			isRevisedProject = false;

			if (ndxRevFiles.Length > 0)
			{
				createRevisionSheetNDXhtmToolStripMenuItem.Enabled = true;
				createRevisionProjectpdfToolStripMenuItem.Enabled = true;
				createRevisionpdfToolStripMenuItem.Enabled = true;

				viewRevisionSheetNDXReportToolStripMenuItem.Enabled = true;
				viewRevisionPDFToolStripMenuItem.Enabled = true;
				viewRevisionProjectpdfDocumentToolStripMenuItem.Enabled = true;

				createSheetIndexHTMLToolStripMenuItem.Enabled = false;
				createProjectIndexXMLToolStripMenuItem.Enabled = false;
				createProjectPDFToolStripMenuItem.Enabled = false;

				viewSheetIndexHTMLToolStripMenuItem.Enabled = false;
				viewProjectPDFDocumentToolStripMenuItem.Enabled = false;

				foreach (ECSO_SheetData sheetData in masterSheetDataList)
				{
					foreach (ECSO_RevisionData revData in sheetData.RevisionDataList)
					{
						if (SheetSetOrganizerUtilities.IsNumeric(revData.RevisionNumber))
						{
							int currentRevisionNumber = Convert.ToInt32(revData.RevisionNumber);
							if (currentRevisionNumber > highestRevisionNumber)
							{
								highestRevisionNumber = currentRevisionNumber;
							}
						}
					}
				}

				if (highestRevisionNumber > 0)
				{
					isRevisedProject = true;
					toolStripStatusLabel1.Text = "Current Project: " + projectRoot + " (Revised)";
				}
			}
			else
			{
				createSheetIndexHTMLToolStripMenuItem.Enabled = true;
				createProjectIndexXMLToolStripMenuItem.Enabled = true;
				createProjectPDFToolStripMenuItem.Enabled = true;

				viewProjectPDFDocumentToolStripMenuItem.Enabled = true;
				viewSheetIndexHTMLToolStripMenuItem.Enabled = true;

				createRevisionSheetNDXhtmToolStripMenuItem.Enabled = false;
				createRevisionProjectpdfToolStripMenuItem.Enabled = false;
				createRevisionpdfToolStripMenuItem.Enabled = false;

				viewRevisionSheetNDXReportToolStripMenuItem.Enabled = false;
				viewRevisionPDFToolStripMenuItem.Enabled = false;
				viewRevisionProjectpdfDocumentToolStripMenuItem.Enabled = false;

				toolStripStatusLabel1.Text = "Current Project: " + projectRoot + " (Original)";
			}
		}

		/// <summary>
		/// Clear empties the old list object itself before the field is pointed at a new list, so
		/// any other holder of that old reference sees it empty. A sheet whose plot file does not
		/// exist on disk gets blank create and modified date strings.
		/// </summary>
		private void LoadMasterSheetDataList()
		{
			masterSheetDataList.Clear();
			masterSheetDataList = GetProjectSheetData();
		
			if (masterSheetDataList.Count > 0)
			{
				foreach (ECSO_SheetData sheetData in masterSheetDataList)
				{
					if (!File.Exists(sheetData.PlotFilePath + sheetData.PlotFileExtension))
					{
						sheetData.PlotFileCreateDateStr = "";
						sheetData.PlotFileModifiedDateStr = "";
					}

					// This builds the root-relative, forward-slash, upper-case form used in the
					// signatory files. For example, C:\P\plots\01_A with extension .pdf becomes
					// ./PLOTS/01_A.PDF. The extension is upper-cased as well before it is
					// appended.
					string strUpper = sheetData.PlotFilePath.ToUpper();
					string replace = strUpper.Replace(ProjectRoot.ToUpper(), ".");
					replace = replace.Replace("\\", "/") + sheetData.PlotFileExtension.ToUpper();

					if (signedProjectFilesList.Contains(replace))
					{
						sheetData.Signed = true;
					}
				}

				// Order codes are recalculated over the whole list first, then the list is sorted
				// using the sheet type's own comparison.
				ReCalculateSheetOrderCodes(masterSheetDataList);

				masterSheetDataList.Sort();
			}
		}

		/// <summary>
		/// Returns an empty list when no project is open. For each sheet set, its own sheets are
		/// added first, then its subsets' sheets. Foreign sheets from the manifest are converted
		/// and added at the very end.
		/// </summary>
		private List<ECSO_SheetData> GetProjectSheetData()
		{
			List<ECSO_SheetData> projectSheets = new List<ECSO_SheetData>();
			if (projectRoot != "")
			{
				foreach (ECSO_SheetSetData sheetSetData in masterProjectData.SheetSetDataList)
				{
					projectSheets.AddRange(sheetSetData.SheetDataList);
					GetSubsetSheetData(projectSheets, sheetSetData.SubSetDataList);
				}

				foreach (SSOManifestXMLData.ForeignSheetXMLData foreignSheetXMLdata in ssoManifestXMLData.ForeignSheets.ForeignSheetsList)
				{
					ECSO_SheetData foreignSheetData = ConvertForeignSheetXMLData2SheetData(foreignSheetXMLdata);

					projectSheets.Add(foreignSheetData);
				}
			}
			return projectSheets;
		}

		/// <summary>
		/// Walks subsets depth-first, and a nested subset's sheets are added before those of the
		/// subset that contains it. For example, subset A holding subset B yields B's sheets, then
		/// A's.
		/// </summary>
		private void GetSubsetSheetData(List<ECSO_SheetData> projectSheets, List<ECSO_SubSetData> subSetDataList)
		{
			foreach (ECSO_SubSetData subSetData in subSetDataList)
			{
				if (subSetData.SubSetDataList.Count > 0)
				{
					GetSubsetSheetData(projectSheets, subSetData.SubSetDataList);
				}
				projectSheets.AddRange(subSetData.SheetDataList);
			}
		}

		/// <summary>
		/// Handles all subsets first, nested ones before their parents, then the sheet set's own
		/// sheets.
		/// </summary>
		private void ProcessSheetSetData(ECSO_SheetSetData sheetSetData)
		{
			ProcessSubSetData(sheetSetData.SubSetDataList);

			UpdateSheetCompositeKeys(sheetSetData.SheetDataList);
		}

		private void ProcessSubSetData(List<ECSO_SubSetData> subSetDataList)
		{
			foreach (ECSO_SubSetData subSetData in subSetDataList)
			{
				if (subSetData.SubSetDataList.Count > 0)
				{
					ProcessSubSetData(subSetData.SubSetDataList);
				}

				UpdateSheetCompositeKeys(subSetData.SheetDataList);
			}
		}

		/// <summary>
		/// Covers only sheets in the extracted sheet sets. Foreign sheets from the manifest are not
		/// part of masterProjectData, so this walk never reaches them.
		/// </summary>
		private void UpdateProjectCompositeKeys()
		{
			foreach (ECSO_SheetSetData sheetSetData in masterProjectData.SheetSetDataList)
			{
				ProcessSheetSetData(sheetSetData);
			}
		}

		/// <summary>
		/// For each sheet flagged NeedsSaving, the current number, name, title and component become
		/// the new originals, and the flag is cleared. After this, those sheets compare as
		/// unchanged until they are edited again. Sheets without the flag are left as they are.
		/// </summary>
		private void UpdateSheetCompositeKeys(List<ECSO_SheetData> sheetDataList)
		{
			foreach (ECSO_SheetData sheetData in sheetDataList)
			{
				if (sheetData.NeedsSaving)
				{
					sheetData.OriginalSheetNumber = sheetData.SheetNumber;
					sheetData.OriginalSheetName = sheetData.SheetName;
					sheetData.OriginalSheetTitle = sheetData.SheetTitle;

					sheetData.OriginalComponentName = sheetData.ComponentName;

					sheetData.NeedsSaving = false;
				}
			}
		}

		/// <summary>
		/// The column name string picks the property to sort on. "SheetNumber" and any unrecognized
		/// name both sort by SheetOrder. List.Sort is not stable, so sheets with equal keys may
		/// change their relative order on every sort. String columns use the default
		/// culture-sensitive CompareTo.
		/// </summary>
		private void SortSheetsByColumnName(string columnName, List<ECSO_SheetData> dataSource)
		{
			if (columnName == "SheetNumber")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.SheetOrder.CompareTo(sd2.SheetOrder);
				});
			}
			else if (columnName == "SheetName")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.SheetName.CompareTo(sd2.SheetName);
				});
			}
			else if (columnName == "SheetTitle")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.SheetTitle.CompareTo(sd2.SheetTitle);
				});
			}
			else if (columnName == "SheetDescription")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.SheetDescription.CompareTo(sd2.SheetDescription);
				});
			}
			else if (columnName == "ComponentName")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.ComponentName.CompareTo(sd2.ComponentName);
				});
			}
			else if (columnName == "AllowPlot")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.AllowPlotting.CompareTo(sd2.AllowPlotting);
				});
			}
			else if (columnName == "FPID1")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.FPID1.CompareTo(sd2.FPID1);
				});
			}
			else if (columnName == "FPID2")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.FPID2.CompareTo(sd2.FPID2);
				});
			}
			else if (columnName == "FPID3")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.FPID3.CompareTo(sd2.FPID3);
				});
			}
			else if (columnName == "County1")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.County1.CompareTo(sd2.County1);
				});
			}
			else if (columnName == "County2")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.County2.CompareTo(sd2.County2);
				});
			}
			else if (columnName == "County3")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.County3.CompareTo(sd2.County3);
				});
			}
			else if (columnName == "RoadNumber")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.RoadNumber.CompareTo(sd2.RoadNumber);
				});
			}
			else if (columnName == "ProjectDescription")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.ProjectDescription.CompareTo(sd2.ProjectDescription);
				});
			}
			else if (columnName == "StructProjectName")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.StructProjectName.CompareTo(sd2.StructProjectName);
				});
			}
			else if (columnName == "DwgFilePath")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.DwgFilePath.CompareTo(sd2.DwgFilePath);
				});
			}
			else if (columnName == "DstFilePath")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.DstFilePath.CompareTo(sd2.DstFilePath);
				});
			}
			else if (columnName == "PlotFilePath")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.PlotFilePath.CompareTo(sd2.PlotFilePath);
				});
			}
			else if (columnName == "DesignedBy")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.DesignedBy.CompareTo(sd2.DesignedBy);
				});
			}
			else if (columnName == "DesignCheckedBy")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.DesignCheckedBy.CompareTo(sd2.DesignCheckedBy);
				});
			}
			else if (columnName == "DrawnBy")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.DrawnBy.CompareTo(sd2.DrawnBy);
				});
			}
			else if (columnName == "DrawingCheckedBy")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.DrawingCheckedBy.CompareTo(sd2.DrawingCheckedBy);
				});
			}
			else if (columnName == "ESignature")
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.ESignature.CompareTo(sd2.ESignature);
				});
			}
			else
			{
				dataSource.Sort(delegate(ECSO_SheetData sd1, ECSO_SheetData sd2)
				{
					return sd1.SheetOrder.CompareTo(sd2.SheetOrder);
				});
			}
		}
//Revised_Sheet_Functions
        public void Rev_UpdatePlottedFileInfo(ECSO_SheetData sheetData, string RevisionNum)
        {
            // Renames a sheet's plot file path for a revision while keeping its folder. With
            // ComponentRefId "3", SheetNumber "C-101", DwgFilePath C:\P\dwg\Plan.dwg, PlotFilePath
            // C:\P\plots\old and RevisionNum "2", the new path is C:\P\plots\03_C-101_Plan_r2. The
            // drawing file name must contain a dot, because Remove(-1) throws when it does not.
            string originalSheetNumber = sheetData.SheetNumber;
            string componentRefId = sheetData.ComponentRefId;
            string dwgFilePath = sheetData.DwgFilePath;
            string dwgFileName = dwgFilePath.Substring(dwgFilePath.LastIndexOf("\\") + 1);
            dwgFileName = dwgFileName.Remove(dwgFileName.LastIndexOf("."));

            String plotFilePath = sheetData.PlotFilePath;
            // Keeps everything up to and including the last backslash. A path with no backslash
            // gives -1 + 1 = 0, which yields an empty folder part.
            string tempPlotFilePath = plotFilePath.Substring(0, (plotFilePath.LastIndexOf("\\") + 1));
            // PadLeft(2, '0') only pads up to two characters, so "3" becomes "03" while "12" or
            // "123" stay as they are.
            string newPlotFileName = componentRefId.PadLeft(2, '0') + "_" + originalSheetNumber + "_" + dwgFileName + "_r" + RevisionNum;

            sheetData.PlotFilePath = tempPlotFilePath + newPlotFileName;
            // PlotFilePath carries no extension here, so the extension is added to read the dates.
            // When no such file exists, File returns its placeholder date instead of throwing.
            sheetData.PlotFileCreateDate = File.GetCreationTime(sheetData.PlotFilePath + sheetData.PlotFileExtension);
            sheetData.PlotFileModifiedDate = File.GetLastWriteTime(sheetData.PlotFilePath + sheetData.PlotFileExtension);
        }

		#endregion
	}
}
