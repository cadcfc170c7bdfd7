/*
 * Carries sheet renumbering edits held in App.NavigatorDataSet into design files and the index.
 * SetFileModifiedFlags must run first: it marks each DgnMetadata row whose sheets changed number,
 * or whose models reference a renumbered sheet. CreateRenumberingXmlDocument then writes only
 * flagged rows into a RenumberingMetadata document, with one File per design file, one
 * SheetMetadata per sheet and optional find-and-replace text. ApplyRenumberingChanges saves that
 * document to the temp folder and starts a "Process_Renumbering" process.
 * ApplyRenumberingChangesToCurrentDgnOnly instead updates the open design file through host
 * messages, writes the returned metadata into the index, saves it and reopens the navigator view.
 */
using System;
using System.IO;
using System.Data;
using System.Xml;
using System.Windows.Forms;

namespace BRIVABEX.SheetInfo.Methods._LaunchProcess {
	/// <summary>
	/// Every method reads the application state, data set, host messaging and main form through
	/// App.
	/// </summary>
	internal class Renumbering {
		#region class data members

		internal Application App;

		/// <summary>
		/// Rebuilt by both apply methods, each time from the current data set flags.
		/// </summary>
		internal XmlDocument RenumberingDoc;
		/// <summary>
		/// Set only by ApplyRenumberingChanges; it stays "" otherwise.
		/// </summary>
		internal string RenumberingDocPath = "";

		#endregion

		#region class constructors

		internal Renumbering(Application app) {
			App = app;
		}

		#endregion

		#region class methods

		/// <summary>
		/// The steps run in this order: read-only check, index lookup, flagging, document build,
		/// sheet matching and update, then the save through the host, then index sync.
		/// exitRenumberingMode turns true only after the save message is sent. Earlier returns
		/// therefore leave renumbering mode active. After the save, every path leaves the mode
		/// once: two early returns call ExitRenumberingMode themselves, and all others reach the
		/// check at the end.
		/// </summary>
		internal void ApplyRenumberingChangesToCurrentDgnOnly() {
			bool exitRenumberingMode = false;

			try {
				// The reply is compared with "TRUE" ignoring case; any other reply lets the update
				// go ahead.
				string readOnlyValue = App.SendMessage("GetDesignFileReadOnly");
				if (readOnlyValue.ToUpper() == "TRUE") {
					App.ShowMessageBox("\nDesign file is read-only.  Unable to apply renumbering changes to the current design file.");
					return;
				}

				//validate the model's associated index file
				string dgnFile = App.SendMessage("GetCurrentDesignFilePath");
				string relPath = App.SendMessage("GetRelativeDesignFilePath");
				App.SheetInfo.SetProjectPaths(dgnFile);

				string dgnXpath = "/KeySheetFiles/DgnMetadata/FileLocation/FilePath";
				// XPath 1.0 has no lower-case function, so translate lowers A–Z in the stored path
				// and compares it with the lowercased relative path. Example: "\Sheets\A.DGN"
				// matches "\sheets\a.dgn". Only ASCII letters are folded.
				dgnXpath += "[translate(., 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz') = ";
				dgnXpath += XPathLiteral(relPath.ToLower()) + "]";
				XmlNode dgnNode = App.MainForm.CurrentNavigatorIndex.SelectSingleNode(dgnXpath);
				if (dgnNode == null) {
					App.ShowMessageBox("\nCurrent design file not found in the current index file.");
					return;
				}
				// FilePath's parent is FileLocation, whose parent is the index's DgnMetadata node;
				// that node is refreshed below.
				XmlNode refNode = dgnNode.ParentNode.ParentNode;

				//set File Modified flags
				SetFileModifiedFlags();

				//create renumbered document
				RenumberingDoc = CreateRenumberingXmlDocument();
				if (RenumberingDoc == null) {
					App.ShowMessageBox("\nError creating the renumbering document.  Unable to apply renumbering changes to the current design file.");
					return;
				}

				// Matches the absolute path written by CreateRenumberingXmlDocument, using the
				// same case-folding trick on the fullpath attribute.
				string xpath = "/RenumberingMetadata/Files/File";
				xpath += "[translate(@fullpath, 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz') = ";
				xpath += XPathLiteral(dgnFile.ToLower()) + "]";
				XmlNode fileNode = RenumberingDoc.SelectSingleNode(xpath);
				if (fileNode == null) {
					App.ShowMessageBox("\nNo changes specified for sheets in the current design file.");
					return;
				}

				XmlNodeList renumberedNodes = fileNode.SelectNodes("./SheetMetadata");
				if (renumberedNodes == null) {
					App.ShowMessageBox("\nNo sheets found in the current design file.  Unable to apply renumbering changes to the current design file.");
					return;
				}

				// Metadata for every model of the open design file comes back as a string; null
				// after parsing means it could not be used.
				string resultStr = App.SendMessage("LoadDgnMetadataAllModels");
				XmlDocument dgnDoc = App.SheetInfo.LoadDgnMetadataDocument(resultStr);
				if (dgnDoc == null) {
					App.ShowMessageBox("\nError accessing the design file.  Unable to apply renumbering changes to the current design file.");
					return;
				}
				//build a list of sheets that have been modified
				bool sheetModified = false;
				XmlNode matchedNode;
				// Each renumbered sheet is matched to a sheet in the design metadata; unmatched
				// sheets are skipped. An exception on one sheet is swallowed so the others still
				// update. sheetModified is true once at least one update finishes.
				foreach (XmlNode renumberedNode in renumberedNodes) {
					try {
						matchedNode = App.Process.Renumbering.GetMatchingSheetNode(dgnDoc, renumberedNode);
						if (matchedNode == null) {
							continue;
						}

						//apply RUG changes
						App.Process.Renumbering.UpdateSheetNode(matchedNode, renumberedNode);
						sheetModified = true;
					} catch {}
				}
				if (sheetModified == false) {
					App.ShowMessageBox("\nNo modified were sheets found in the current design file.");
					return;
				}

				// The whole modified document follows the colon. The reply holds the saved
				// metadata and is parsed again below.
				resultStr = App.SendMessage("SaveDgnMetadataAllModels:" + dgnDoc.OuterXml);
				exitRenumberingMode = true;

				#region synchronize the updated dgn with the navigator file

				XmlDocument updatedDgnDoc = App.SheetInfo.LoadDgnMetadataDocument(resultStr);
				if (updatedDgnDoc == null) {
					App.ShowMessageBox("\nError retrieving data from the current design file.  Unable to update the current index file.");
					App.MainForm.ExitRenumberingMode();
					return;
				}

				XmlNodeList updatedSheetNodes = updatedDgnDoc.SelectNodes("/DgnMetadata/SheetMetadata");
				// Takes every child of the root, not only SheetMetadata nodes, as the new content
				// for the index node.
				string newSheetMetadataXml = updatedDgnDoc.SelectSingleNode("/DgnMetadata").InnerXml;

				//replace the index node's old dgn metadata
				App.Index.Build.UpdateDgnMetadataNode(refNode, newSheetMetadataXml);

				//add the updated dgn metadata back into the index file
				App.Index.Build.AppendSheetMetadataNodes(refNode, newSheetMetadataXml);

				//remove File Stamp record
				BRIVABEX.Helpers.XmlHelper.SetAttributeValue(refNode, "stamp", "");

				//apply primary component by initializing the sheets
				App.Index.PrimaryComponents.ApplyPrimaryComponent(App.MainForm.CurrentNavigatorIndex);

				#endregion

				//save the index file
				try {
					// Overwrites the index file at its current full path.
					App.MainForm.CurrentNavigatorIndex.Save(App.MainForm.CurrentNavigatorIndexFullPath);
				} catch (Exception exc) {
					App.ShowMessageBox("Error saving the updated index file: \n\n" + exc.Message);
					// Returning here skips the view refresh, so the mode is exited before
					// returning.
					App.MainForm.ExitRenumberingMode();
					return;
				}

				//refresh the current navigator view
				if (App.ProjectIndexLoaded) {
					// Reloads whichever kind of index is open, project or component.
					App.MainForm.OpenProjectIndex();
				} else {
					App.MainForm.OpenComponentIndex();
				}
			} catch (Exception exc) {
				App.ShowExceptionBox(exc);
			}

			if (exitRenumberingMode) {
				App.MainForm.ExitRenumberingMode();
			}
		}

		/// <summary>
		/// XPath 1.0 string literals have no escape character, so the delimiter is chosen to be a
		/// quote absent from the value. If both kinds occur, the value is split around apostrophes
		/// with concat. Example: O'Neil"s becomes concat('O', "'", 'Neil"s').
		/// </summary>
		private static string XPathLiteral(string value) {
			if (value.IndexOf('\'') < 0) {
				return "'" + value + "'";
			}
			if (value.IndexOf('"') < 0) {
				return "\"" + value + "\"";
			}
			return "concat('" + value.Replace("'", "', \"'\", '") + "')";
		}

		/// <summary>
		/// A setup failure returns silently because the log does not exist yet. The document is
		/// saved even when no file was flagged, in which case Files is empty. Renumbering mode ends
		/// once the save succeeds and before the second process starts. Launch errors are shown as
		/// a warning and logged.
		/// </summary>
		internal void ApplyRenumberingChanges() {
			string warningMsg = "Unable to apply renumbering changes.\n\n";
			string logMessage = "";

			try {
				App.InitializeTempFolder();
                App.SheetInfo.SetProjectPaths();
				App.CreateStartupLog();
			} catch {
				return;
			}
			XmlNode LogEntryNode = App.AppendLogEntryNode("LaunchProcess.ApplyRenumberingChanges", true);
			App.AppendLogEntry(LogEntryNode, "Temp folder initialized.", App.TempFolderPath);

			App.AppendLogEntry(LogEntryNode, "Create renumbering document...");
			try {
				SetFileModifiedFlags();
				//whether or not there were changes, save renumbering document
				RenumberingDocPath = App.TempFolderPath + "SheetInfo_Renumbering.xml";
				RenumberingDoc = CreateRenumberingXmlDocument();
				RenumberingDoc.Save(RenumberingDocPath);
                App.AppendLogEntry(LogEntryNode, "Renumbering document created.", RenumberingDocPath);
				// If creating or saving the document throws, this line is skipped and the mode
				// stays active.
				App.MainForm.ExitRenumberingMode();
			} catch (Exception exc) {
				App.ShowExceptionBox(exc);
				return;
			}

			App.AppendLogEntry(LogEntryNode, "Launching second process...", "Process_Renumbering");
			try {
                string indexType = App.MainForm.CurrentNavigatorIndexType;
                string indexPath = App.MainForm.CurrentNavigatorIndexFullPath;
				App.LaunchProcess.StartAndWait(false, "Process_Renumbering", indexType, indexPath, "");
			} catch (Exception exc) {
				logMessage = warningMsg + exc.Message;
				App.ShowWarningBox(logMessage);
				App.AppendLogEntry(LogEntryNode, "Exception", exc.Message);
			}
		}

		/// <summary>
		/// Every row's flag is first reset to false, so the flags describe only the current edits.
		/// A row whose file does not exist under the root folder stays false. Otherwise a row is
		/// flagged when any of its sheets changed number. If not, and reference updating is on, it
		/// is flagged when its models' sheet-number references contain a renumbered sheet's
		/// original number.
		/// </summary>
		internal void SetFileModifiedFlags() {
            DataTable dgnRefTable = App.NavigatorDataSet.Tables["DgnMetadata"];
            foreach (DataRow dgnRefRow in dgnRefTable.Rows) {
				dgnRefRow["FileModified"] = false;
				string relFilename = (string)dgnRefRow["Filename"];
                //make sure filename is back-slashed
				relFilename = relFilename.Replace("/", "\\");
				if (relFilename[0] != '\\') {
					relFilename = "\\" + relFilename;
				}
				string filename = App.MainForm.NavigatorRootProjectFolder + relFilename;
				if (!File.Exists(filename)) {
					continue;
				}
				bool fileModified = false;
				DataRow[] sheetRows = dgnRefRow.GetChildRows("DgnSheet");
                foreach (DataRow sheetRow in sheetRows) {//compare the original sheetNumber to the new one
					// The sheet's current field string is compared with OriginalFieldString; the
					// first difference flags the file and ends the sheet loop.
					string sheetNumber = App.Navigator.BuildDataSet.GetSheetRowFieldString(sheetRow);
					string originalNumber = (string)sheetRow["OriginalFieldString"];
                    if (sheetNumber != originalNumber) {//sheet was renumbered
						dgnRefRow["FileModified"] = true;
						fileModified = true;
						break;
					}
				}//foreach (DataRow sheetRow in sheetRows) {//compare the original sheetNumber to the new one
				if (!fileModified && App.MainForm.UpdateSheetNumberReferences) {//look for sheet-number-references in the model nodes
					string modelSheetNumbers = "";
					DataRow[] modelRows = dgnRefRow.GetChildRows("DgnModel");
					foreach (DataRow modelRow in modelRows) {
						// Each model stores its references as one '['-separated string. Fragments
						// are gathered into one string, skipping any already contained in it.
						// Example: "[C-1[C-2" and then "[C-2[C-3" give "[C-1[C-2 [C-3". The
						// leading empty fragment is never added because IndexOf("") returns 0.
						string sheetNumberReferences = modelRow["SheetNumberReferences"].ToString();
						string[] references = sheetNumberReferences.Split('[');
						foreach (string sheetNumber in references) {
							if (modelSheetNumbers.IndexOf(sheetNumber) < 0) {
								modelSheetNumbers += "[" + sheetNumber;
							}
						}
						modelSheetNumbers = modelSheetNumbers.Trim();
						modelSheetNumbers += " ";
					}
					modelSheetNumbers = modelSheetNumbers.Trim();
					if (modelSheetNumbers.Length > 0) {
                        // The leading empty element from the split never contains a non-empty
                        // sheet number, so it cannot match.
                        string[] modelArray = modelSheetNumbers.Split('[');
						bool found = false;
						DataTable sheetTable = App.NavigatorDataSet.Tables["SheetMetadata"];
						foreach (DataRow sheetRow in sheetTable.Rows) {
							string originalSheetNumber = sheetRow["OriginalSheetNumber"].ToString().Trim();
							string sheetNumber = sheetRow["SheetNumber"].ToString().Trim();
							// A sheet counts as renumbered when its original number is non-empty
							// and differs from the current one ignoring case.
							// GetUpdateSheetReferencesXml uses the same test.
							if ((originalSheetNumber.Length > 0) && (originalSheetNumber.ToUpper() != sheetNumber.ToUpper())) {
								//sheets was renumbered
								foreach (string reference in modelArray) {
									if (reference.IndexOf(originalSheetNumber) >= 0) {
										dgnRefRow["FileModified"] = true;
										found = true;
										break;
									} else if (originalSheetNumber.IndexOf("-") >= 0) {
										//search for text reference if the sheet-number has been properly formatted 
										originalSheetNumber = originalSheetNumber.Replace(" ", "");
										string testOriginalSheetNumber = originalSheetNumber;
										testOriginalSheetNumber = testOriginalSheetNumber.Replace("-", " -");
										if (reference.IndexOf(testOriginalSheetNumber) >= 0) {
											dgnRefRow["FileModified"] = true;
											found = true;
											break;
										} else {
											testOriginalSheetNumber = originalSheetNumber.Replace("-", "- ");
											if (reference.IndexOf(testOriginalSheetNumber) >= 0) {
												dgnRefRow["FileModified"] = true;
												found = true;
												break;
											} else {
												testOriginalSheetNumber = originalSheetNumber.Replace("-", " - ");
												if (reference.IndexOf(testOriginalSheetNumber) >= 0) {
													dgnRefRow["FileModified"] = true;
													found = true;
													break;
												}
											}
										}
									}
								}//foreach (string reference in modelArray) {
								//break out of the sheet loop if we found the file we're looking for
								if (found) {
									// The flag is already set, so no more sheets need checking for
									// this file.
									break;
								}
							}//if ((originalSheetNumber.Length > 0) && (originalSheetNumber.ToUpper() != sheetNumber.ToUpper())) {
						}//foreach (DataRow sheetRow in sheetTable.Rows) {
					}//if (modelSheetNumbers.Length > 0) {
				}//if (!fileModified && App.MainForm.UpdateSheetNumberReferences) {
			}//foreach (DataRow dgnRefRow in dgnRefTable.Rows) {
		}//internal void SetFileModifiedFlags() {
		
		/// <summary>
		/// Writes one fullpath per File entry, one per line, into a new text file that replaces any
		/// old one. A File without that attribute gives an empty line. All exceptions are
		/// swallowed, so a bad path leaves no file or a partial one.
		/// </summary>
		internal void CreateRenumberingFileList(XmlDocument xmldoc, string filepath) {
			FileInfo fileInfo = null;
			StreamWriter fileWriter = null;
			//start with a new file list
			try {
				if (File.Exists(filepath)) {
					File.Delete(filepath);
				}
			} catch {}

			try {
				fileInfo = new FileInfo(filepath);
				fileWriter = fileInfo.CreateText();

				XmlNodeList nodeList = xmldoc.SelectNodes("/RenumberingMetadata/Files/File");
				if (nodeList != null) {
					string fullpath;
					foreach (XmlNode node in nodeList) {
						try {
							fullpath = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(node, "fullpath");
							fileWriter.WriteLine(fullpath);
						} catch {
							//ignore exceptions
						}
					}
				}
			}
			catch {
			}
			// Closing is in its own try so the writer is flushed and closed even after a write
			// error.
			try {
				if (fileWriter != null) {
					fileWriter.Flush();
					fileWriter.Close();
				}
			} catch {}
			fileWriter = null;
			fileInfo = null;
		}//end void CreateRenumberingFileList

		internal XmlDocument CreateRenumberingXmlDocument() {
			string DgnVersion = App.SendMessage("GetVersionNumber");

			string componentName = "";
			// Index 0 leaves componentName empty, which includes sheets of every component.
			if (App.MainForm.NavigatorView.cboComponents.SelectedIndex > 0) {
				componentName = App.MainForm.NavigatorView.cboComponents.Text;
			}

			XmlDocument renumberedDocument = new XmlDocument();
			// The empty index attribute must exist, because SetAttributeValue only changes
			// existing attributes.
			renumberedDocument.LoadXml("<?xml version=\"1.0\" encoding=\"utf-8\" ?><RenumberingMetadata index=\"\" />");
			BRIVABEX.Helpers.XmlHelper.SetAttributeValue(renumberedDocument, "/RenumberingMetadata", "index", this.App.MainForm.CurrentNavigatorIndexFullPath);

			XmlNode RenumberingMetadataNode = renumberedDocument.SelectSingleNode("/RenumberingMetadata");
			// Files is added even when no row is flagged, so the document then has an empty Files
			// element.
			XmlNode FilesNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(RenumberingMetadataNode, "Files");

			DataTable dgnRefTable = App.NavigatorDataSet.Tables["DgnMetadata"];
			foreach (DataRow dgnRefRow in dgnRefTable.Rows) {
				// FileModified holds the result of the last SetFileModifiedFlags run.
				bool fileModified = (bool)dgnRefRow["FileModified"];
				if (fileModified) {
					string relFilename = (string)dgnRefRow["Filename"];
					//make sure filename is back-slashed
					relFilename = relFilename.Replace("/", "\\");
					if (relFilename[0] != '\\') {
						relFilename = "\\" + relFilename;
					}
					string filename = this.App.MainForm.NavigatorRootProjectFolder + relFilename;

					string xml = "";
					// The embedded template's SheetMetadata content is the starting body of every
					// sheet node for this file.
					xml = BRIVABEX.Helpers.AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.NavigatorIndex.SheetNodeVersion03.xml");

					XmlDocument tempDoc = new XmlDocument();
					tempDoc.LoadXml(xml);
					string newSheetMetadataXml = tempDoc.SelectSingleNode("/SheetMetadata").InnerXml;

					XmlNode FileNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(FilesNode, "File");
					// The absolute path here is what ApplyRenumberingChangesToCurrentDgnOnly looks
					// up by fullpath.
					BRIVABEX.Helpers.XmlHelper.AppendAttribute(FileNode, "fullpath", filename);

					DataRow[] sheetRows = dgnRefRow.GetChildRows("DgnSheet");
					foreach (DataRow sheetRow in sheetRows) {
						// With a component chosen, sheets of other components are left out,
						// comparing names ignoring case.
						if (componentName.Length > 0) {
							string scName = (string)sheetRow["SheetComponent"];
							if (componentName.ToUpper() != scName.ToUpper()) {
								//ignore sheets not in the given component
								continue;
							}
						}

						XmlNode SheetMetadataNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(FileNode, "SheetMetadata");
						// The template body goes in first; attributes, the optional RevBlockText
						// and the wrapper's values are then added to it.
						SheetMetadataNode.InnerXml = newSheetMetadataXml;
						string originalSheetNumber = sheetRow["OriginalSheetNumber"].ToString();
						BRIVABEX.Helpers.XmlHelper.AppendAttribute(SheetMetadataNode, "original_sheet_number", originalSheetNumber);
						BRIVABEX.Helpers.XmlHelper.AppendAttribute(SheetMetadataNode, "model", (string)sheetRow["ModelName"]);
					    // Revision date, author and description are written only for sheets
					    // selected for revision.
					    if ((bool)sheetRow["SelectedForRevision"]) {
					        XmlNode revNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(SheetMetadataNode, "RevBlockText");
					        BRIVABEX.Helpers.XmlHelper.AppendAttribute(revNode, "rev_date", sheetRow["SheetRevisionDate"].ToString());
					        BRIVABEX.Helpers.XmlHelper.AppendAttribute(revNode, "rev_by", sheetRow["SheetRevisionBy"].ToString());
					        BRIVABEX.Helpers.XmlHelper.AppendAttribute(revNode, "rev_description", sheetRow["SheetRevisionDescription"].ToString());
					    }

						// The wrapper is given the new node, and the calls below pass this row's
						// values to it.
						BRIVABEX.SheetInfo.XmlWrappers.NavigatorIndex.SheetNode.Version03 sheetNode = new BRIVABEX.SheetInfo.XmlWrappers.NavigatorIndex.SheetNode.Version03(SheetMetadataNode);
						sheetNode.SetSheetNumber((string)sheetRow["SheetNumber"]);
                        sheetNode.SetSheetRevision(sheetRow["SheetRevision"].ToString());
						sheetNode.SetSheetDescription((string)sheetRow["SheetDescription1"], (string)sheetRow["SheetDescription2"]);
						sheetNode.SetProjectDescription((string)sheetRow["ProjectDescription1"], (string)sheetRow["ProjectDescription2"]);
						sheetNode.SetCounty((string)sheetRow["County1"], (string)sheetRow["County2"]);
						sheetNode.SetFPI((string)sheetRow["FPI1"], (string)sheetRow["FPI2"]);
						sheetNode.SetStateRoadNumber((string)sheetRow["StateRoadNumber"]);
						sheetNode.SetSheetComponent((string)sheetRow["SheetComponent"]);
						sheetNode.SetSheetComponentSequence((string)sheetRow["SheetComponentSequence"]);
                        sheetNode.SetSheetType((string)sheetRow["SheetType"]);
						sheetNode.SetPlot((bool)sheetRow["Plot"]);
						sheetNode.SetObsolete((bool)sheetRow["Obsolete"]);
						sheetNode.SetDigitalSignature((string)sheetRow["DigitalSignature"]);
						sheetNode.SetEngineeringRecord((string)sheetRow["EngineeringRecord"]);

						// Four plot points and four state plane points are passed as X, Y and Z
						// strings straight from the row.
						sheetNode.SetPlotPoint(1, (string)sheetRow["PlotPoint1X"], (string)sheetRow["PlotPoint1Y"], (string)sheetRow["PlotPoint1Z"]);
						sheetNode.SetPlotPoint(2, (string)sheetRow["PlotPoint2X"], (string)sheetRow["PlotPoint2Y"], (string)sheetRow["PlotPoint2Z"]);
						sheetNode.SetPlotPoint(3, (string)sheetRow["PlotPoint3X"], (string)sheetRow["PlotPoint3Y"], (string)sheetRow["PlotPoint3Z"]);
						sheetNode.SetPlotPoint(4, (string)sheetRow["PlotPoint4X"], (string)sheetRow["PlotPoint4Y"], (string)sheetRow["PlotPoint4Z"]);

						sheetNode.SetStatePlanePoint(1, (string)sheetRow["StatePlanePoint1X"], (string)sheetRow["StatePlanePoint1Y"], (string)sheetRow["StatePlanePoint1Z"]);
						sheetNode.SetStatePlanePoint(2, (string)sheetRow["StatePlanePoint2X"], (string)sheetRow["StatePlanePoint2Y"], (string)sheetRow["StatePlanePoint2Z"]);
						sheetNode.SetStatePlanePoint(3, (string)sheetRow["StatePlanePoint3X"], (string)sheetRow["StatePlanePoint3Y"], (string)sheetRow["StatePlanePoint3Z"]);
						sheetNode.SetStatePlanePoint(4, (string)sheetRow["StatePlanePoint4X"], (string)sheetRow["StatePlanePoint4Y"], (string)sheetRow["StatePlanePoint4Z"]);
					}
				}
			}

			//look for UpdateSheetNumberReference data
			if (this.App.MainForm.UpdateSheetNumberReferences) {
				// The section is added only when at least one replacement was produced, which is
				// signalled by a non-empty string.
				string findAndReplaceTextXml = GetUpdateSheetReferencesXml();
				if (findAndReplaceTextXml.Length > 0) {
					XmlNode UpdateSheetNumberReferenceNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(RenumberingMetadataNode, "UpdateSheetNumberReferences");
					UpdateSheetNumberReferenceNode.InnerXml = findAndReplaceTextXml;
				}
			}

			return renumberedDocument;
		}

		/// <summary>
		/// Builds &lt;FindAndReplaceText&gt; holding a SearchCriteria copied from the settings and
		/// a ReplaceText with one Text old/new pair per renumbered sheet. It returns that XML, or
		/// "" when no pair was made.
		/// </summary>
		string GetUpdateSheetReferencesXml() {
			XmlDocument renumbering = new XmlDocument();
			renumbering.LoadXml("<FindAndReplaceText />");
			XmlNode FindAndReplaceTextNode = renumbering.SelectSingleNode("/FindAndReplaceText");

			//just grab the formatting
			XmlNode searchCriteriaNode = App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/SearchCriteria/SheetNumberReferences");
			XmlNode SearchCriteriaNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(FindAndReplaceTextNode, "SearchCriteria");
			// The settings must contain this SearchCriteria node, or reading its InnerXml throws.
			SearchCriteriaNode.InnerXml = searchCriteriaNode.InnerXml;

			XmlNode TextNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(FindAndReplaceTextNode, "ReplaceText");
			bool found = false;

			DataTable sheetTable = App.NavigatorDataSet.Tables["SheetMetadata"];
			foreach (DataRow sheetRow in sheetTable.Rows) {
				string originalSheetNumber = sheetRow["OriginalSheetNumber"].ToString().Trim();
				string sheetNumber = sheetRow["SheetNumber"].ToString().Trim();
				if ((originalSheetNumber.Length > 0) && (originalSheetNumber.ToUpper() != sheetNumber.ToUpper())) {
					//sheet was renumbered
					string prefix = "";
					string sheetnumber = "";
					string suffix = "";

					// The original number is split into prefix, number and suffix; a row whose
					// number segment comes back empty adds nothing.
					App.SheetInfo.GetSheetNumberSegments(originalSheetNumber, out prefix, out sheetnumber, out suffix);
					if (sheetnumber.Length > 0) {
						if (prefix.Length > 0) {
							XmlNode newTextNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(TextNode, "Text");
							// Example: prefix "C", number "12" and suffix "A" give old "C-12A";
							// new is the row's current sheet number.
							BRIVABEX.Helpers.XmlHelper.AppendAttribute(newTextNode, "old", prefix + "-" + sheetnumber + suffix);
							BRIVABEX.Helpers.XmlHelper.AppendAttribute(newTextNode, "new", sheetNumber);
						} else {
							//handle C--A-3, E--B-11, etc
							XmlNode newTextNode = BRIVABEX.Helpers.XmlHelper.CreateChildNode(TextNode, "Text");
							// Without a prefix, both strings get a leading space, so the match
							// needs a space before the number.
							BRIVABEX.Helpers.XmlHelper.AppendAttribute(newTextNode, "old", " " + sheetnumber + suffix);
							BRIVABEX.Helpers.XmlHelper.AppendAttribute(newTextNode, "new", " " + sheetNumber);
						}
						found = true;
					}
				}
			}

			if (found) {
				// The document has no declaration, so its InnerXml is just the root element's
				// markup.
				return renumbering.InnerXml;
			} else {
				return "";
			}
		}
		#endregion
	}
}
