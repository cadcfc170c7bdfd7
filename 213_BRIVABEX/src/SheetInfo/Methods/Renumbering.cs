/*
 * Turns sheet edits held in the navigator dataset into a renumbering XML document and applies it,
 * either to the open design file directly or through a second process. SetFileModifiedFlags must
 * run first: it marks each DgnMetadata row whose sheets changed, or whose sheet number reference
 * text mentions a renumbered sheet. CreateRenumberingXmlDocument reads only those marks when it
 * writes File and SheetMetadata nodes plus an optional find-and-replace block.
 * ApplyRenumberingChangesToCurrentDgnOnly then pushes the matching sheets into the host's metadata
 * and rebuilds the index entry. ApplyRenumberingChanges instead saves the document to the temp
 * folder and launches Process_Renumbering, with RenumberingDoc holding the latest document between
 * steps.
 */
using System;
using System.Data;
using System.IO;
using System.Xml;
using BRIVABEX.Helpers;
using BRIVABEX.SheetInfo.XmlWrappers.NavigatorIndex.SheetNode;

namespace BRIVABEX.SheetInfo.Methods
{
    namespace _LaunchProcess
    {
        /// <summary>
        /// LaunchProcess class for methods involved with renumbering.
        /// </summary>
        internal class Renumbering
        {
            //Allow a reference to the Application instance.
            internal Application App;
            //Declare other class variables.
            internal XmlDocument RenumberingDoc;
            /// <summary>
            /// Set only by ApplyRenumberingChanges, to the temp-folder file it saves; it stays
            /// empty when the current-file-only path is used.
            /// </summary>
            internal string RenumberingDocPath = "";

            /// <summary>
            /// Class constructor.
            /// </summary>
            /// <param name="app">Application instance.</param>
            internal Renumbering(Application app)
            {
                // Every method reaches the host messages, main form, navigator dataset and index
                // builders through this reference, so it must be set before any method runs.
                this.App = app;
            }

            /// <summary>
            /// Method to perform the renumbering logic.
            /// >>>>>>>>>>>>>>>>>>> RENUMBERING METHOD #1 <<<<<<<<<<<<<<<<<<<<
            /// For this method ONLY the current design file is updated.  The current index is also updated.
            /// </summary>
            internal void ApplyRenumberingChangesToCurrentDgnOnly()
            {
                // Becomes true only once the edited metadata has been sent back to the host. The
                // final step uses it to leave renumbering mode only after the design file was
                // really changed, so failures before that point keep the user in renumbering mode
                // with the edits intact.
                bool updates_were_saved = false;
                try
                {
                    #region Make sure design file is writable.
                    // The host replies with a text flag. Comparing the upper-cased reply to TRUE
                    // accepts any casing, and any other reply, including an empty one, is treated
                    // as writable.
                    string read_only = App.SendMessage("GetDesignFileReadOnly");
                    if (read_only.ToUpper() == "TRUE")
                    {
                        App.ShowMessageBox("\nDesign file is read-only.  Unable to apply renumbering changes to the current design file.");
                        return;
                    }
                    #endregion
                    #region Get the current design file path and the relative path to use when searching the current navigator index.
                    string current_design_file_path = App.SendMessage("GetCurrentDesignFilePath");
                    // Two forms of the path are needed: the relative one to find the entry in the
                    // navigator index, and the full one to find the File node in the renumbering
                    // document, whose fullpath attribute holds absolute paths.
                    string current_relative_design_file_path = App.SendMessage("GetRelativeDesignFilePath");
                    App.SheetInfo.SetProjectPaths(current_design_file_path);
                    #endregion
                    #region Make sure the current navigator index contains a reference to the design file.
                    string xpath_search = "/KeySheetFiles/DgnMetadata/FileLocation/FilePath";
                    // XPath 1.0 has no lower-case function, so translate maps A-Z to a-z on the
                    // stored path while the C# side lowercases the search value; the match is
                    // therefore case-insensitive for ASCII letters only. The CleanXpath result is
                    // spliced in as the comparison operand.
                    xpath_search += "[translate(., 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz') = " + BRIVABEX.Helpers.XmlHelper.CleanXpath(current_relative_design_file_path.ToLower()) + "]";
                    XmlNode current_design_file_reference_node = App.MainForm.CurrentNavigatorIndex.SelectSingleNode(xpath_search);
                    if (current_design_file_reference_node == null)
                    {
                        App.ShowMessageBox("\nCurrent design file not found in the current index file.");
                        return;
                    }
                    // The search matched DgnMetadata/FileLocation/FilePath, so two steps up yields
                    // the DgnMetadata element that is rebuilt and saved further down.
                    XmlNode current_dgn_metadata_node = current_design_file_reference_node.ParentNode.ParentNode;
                    #endregion

                    //Set the file modified flags.
                    SetFileModifiedFlags();

                    #region Create the renumbering document.
                    // The document is built from the whole dataset using the FileModified flags
                    // set just before, and only the entry for the current file is used here. The
                    // flags must be refreshed first, or stale marks decide which files appear.
                    this.RenumberingDoc = CreateRenumberingXmlDocument();
                    if (this.RenumberingDoc == null)
                    {
                        App.ShowMessageBox("\nError creating the renumbering document.  Unable to apply renumbering changes to the current design file.");
                        return;
                    }
                    #endregion
                    #region Select the list of SheetMetadata nodes for the current design file from the renumbering document.
                    xpath_search = "/RenumberingMetadata/Files/File";
                    // Finds this file's File node by its absolute fullpath, again
                    // case-insensitively. A file with no FileModified mark has no node, so the
                    // method stops before touching the design file. A node can also exist with no
                    // sheets when the component filter excluded them all; that case falls through
                    // to the no-sheet-updated message below.
                    xpath_search += "[translate(@fullpath, 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz') = " + BRIVABEX.Helpers.XmlHelper.CleanXpath(current_design_file_path.ToLower()) + "]";
                    XmlNode current_design_file_node = this.RenumberingDoc.SelectSingleNode(xpath_search);
                    if (current_design_file_node == null)
                    {
                        App.ShowMessageBox("\nNo changes specified for sheets in the current design file.");
                        return;
                    }
                    XmlNodeList sheet_metadata_nodes = current_design_file_node.SelectNodes("./SheetMetadata");
                    if (sheet_metadata_nodes == null)
                    {
                        App.ShowMessageBox("\nNo sheets found in the current design file.  Unable to apply renumbering changes to the current design file.");
                        return;
                    }
                    #endregion
                    #region Load the current design file metadata.
                    // The host returns the metadata of every model as one XML string. A null from
                    // LoadDgnMetadataDocument is treated as unreadable and ends the method before
                    // anything is changed.
                    string dgn_metadata_xml = App.SendMessage("LoadDgnMetadataAllModels");
                    XmlDocument dgn_metadata_doc = App.SheetInfo.LoadDgnMetadataDocument(dgn_metadata_xml);
                    if (dgn_metadata_doc == null)
                    {
                        App.ShowMessageBox("\nError accessing the design file.  Unable to apply renumbering changes to the current design file.");
                        return;
                    }
                    #endregion
                    #region Update the current design file metadata.
                    bool at_least_one_sheet_updated = false;
                    // Each requested sheet is paired with the design file's own sheet node through
                    // the Renumbering instance held by App.Process, not through this object. A
                    // sheet with no match is skipped, and an exception on one sheet is swallowed
                    // so the remaining sheets still apply. Only a completed update sets the flag.
                    foreach(XmlNode sheet_metadata_node in sheet_metadata_nodes)
                    {
                        try
                        {
                            XmlNode dgn_metadata_sheet_node = App.Process.Renumbering.GetMatchingSheetNode(dgn_metadata_doc, sheet_metadata_node);
                            if (dgn_metadata_sheet_node == null) continue;
                            App.Process.Renumbering.UpdateSheetNode(dgn_metadata_sheet_node, sheet_metadata_node);
                            at_least_one_sheet_updated = true;
                        }
                        catch
                        {
                        }
                    }
                    // If nothing matched, the metadata is never sent back, updates_were_saved
                    // stays false and renumbering mode is kept.
                    if (!at_least_one_sheet_updated)
                    {
                        App.ShowMessageBox("\nNo modified were sheets found in the current design file.");
                        return;
                    }
                    // The reply to the save message replaces dgn_metadata_xml and is parsed next
                    // as the updated metadata. The index is therefore rebuilt from what the host
                    // reports after saving, not from the local document.
                    dgn_metadata_xml = App.SendMessage("SaveDgnMetadataAllModels:" + dgn_metadata_doc.OuterXml);
                    updates_were_saved = true;
                    #endregion
                    #region Update the current index file with the metadata from the design file.
                    // Past this point the design file has already changed, so each early return
                    // leaves renumbering mode itself; returning without doing so would skip the
                    // exit step at the end of the method.
                    XmlDocument updated_dgn_metadata_doc = App.SheetInfo.LoadDgnMetadataDocument(dgn_metadata_xml);
                    if (updated_dgn_metadata_doc == null)
                    {
                        App.ShowMessageBox("\nError retrieving data from the current design file.  Unable to update the current index file.");
                        App.MainForm.ExitRenumberingMode();
                        return;
                    }
                    updated_dgn_metadata_doc.SelectNodes("/DgnMetadata/SheetMetadata");
                    // Only the children of the DgnMetadata root are passed on, without the root
                    // element itself.
                    string updated_dgn_metadata_inner_xml = updated_dgn_metadata_doc.SelectSingleNode("/DgnMetadata").InnerXml;
                    // The DgnMetadata entry found earlier is refreshed from the new inner XML
                    // first, and then its sheet nodes are appended from the same XML. Both calls
                    // work on that same node, and the stamp attribute is cleared afterwards.
                    App.Index.Build.UpdateDgnMetadataNode(current_dgn_metadata_node, updated_dgn_metadata_inner_xml);
                    App.Index.Build.AppendSheetMetadataNodes(current_dgn_metadata_node, updated_dgn_metadata_inner_xml);
                    BRIVABEX.Helpers.XmlHelper.SetAttributeValue(current_dgn_metadata_node, "stamp", "");
                    //Apply primary component to renumbered navigator index.
                    App.Index.PrimaryComponents.ApplyPrimaryComponent(App.MainForm.CurrentNavigatorIndex);
                    try
                    {
                        // The index is saved to its own path. A failure is reported and returns,
                        // but the design file changes remain, so renumbering mode is left first.
                        App.MainForm.CurrentNavigatorIndex.Save(App.MainForm.CurrentNavigatorIndexFullPath);
                    }
                    catch(Exception ex)
                    {
                        App.ShowMessageBox("Error saving the updated index file: \n\n" + ex.Message);
                        App.MainForm.ExitRenumberingMode();
                        return;
                    }
                    // The index on disk was just rewritten, so the matching view is reopened: the
                    // project index when one is loaded, otherwise the component index.
                    if (App.ProjectIndexLoaded) App.MainForm.OpenProjectIndex();
                    else App.MainForm.OpenComponentIndex();
                    #endregion
                }
                catch (Exception ex)
                {
                    // Any exception not handled above is shown here. Execution then continues to
                    // the exit step, which leaves renumbering mode only if the design file had
                    // already been saved.
                    App.ShowExceptionBox(ex);
                }

                #region Exit renumbering mode.
                if (updates_were_saved)
                {
                    App.MainForm.ExitRenumberingMode();   
                }
                #endregion
            }

            /// <summary>
            /// Method to perform the renumbering logic.
            /// </summary>
            internal void ApplyRenumberingChanges()
            {
                //Set a starting message.
                string starting_msg = "Unable to apply renumbering changes.\n\n";
                // Holds the combined text that is shown and logged if launching the second process
                // fails.
                string exception_msg = "";
                //Reset the temp folder.
                try
                {
                    // The temp folder, project paths and startup log must all be ready before the
                    // log entries and temp file below. If any of these steps throws, the method
                    // returns silently, with nothing shown or logged.
                    App.InitializeTempFolder();
                    App.SheetInfo.SetProjectPaths();
                    App.CreateStartupLog();
                }
                catch
                {
                    return;
                }

                #region Create the renumbering document.
                XmlNode parent_node;
                //Create parent log node.
                parent_node = App.AppendLogEntryNode("LaunchProcess.ApplyRenumberingChanges", true);
                // Each step below is logged against parent_node, the entry created for this
                // method.
                App.AppendLogEntry(parent_node, "Create renumbering document...");
                try
                {
                    //Set the file modified flags.
                    SetFileModifiedFlags();

                    // The path is formed by plain concatenation, so TempFolderPath is expected to
                    // end with a directory separator. The launch below does not pass this path; it
                    // passes only the index type and the index path.
                    this.RenumberingDocPath = App.TempFolderPath + "SheetInfo_Renumbering.xml";
                    // If building the document or saving it throws, the catch shows the error and
                    // returns before any launch. Renumbering mode is left only after the save has
                    // completed.
                    this.RenumberingDoc = CreateRenumberingXmlDocument();
                    this.RenumberingDoc.Save(this.RenumberingDocPath);
                    App.AppendLogEntry(parent_node, "Renumbering document created.", this.RenumberingDocPath);
                    //Exit renumbering mode.
                    App.MainForm.ExitRenumberingMode();
                }
                catch (Exception ex)
                {
                    App.ShowExceptionBox(ex);
                    return;
                }
                #endregion
                #region Launch a second process to apply renumbering changes.
                App.AppendLogEntry(parent_node, "Launching second process...", "Process_Renumbering");
                try
                {
                    string index_type = App.MainForm.CurrentNavigatorIndexType;
                    string index_fullpath = App.MainForm.CurrentNavigatorIndexFullPath;
                    // Renumbering mode was already left above, so a failure here only produces a
                    // warning and a log entry. The saved renumbering file remains in the temp
                    // folder.
                    App.LaunchProcess.StartAndWait(false, "Process_Renumbering", index_type, index_fullpath, "");
                }
                catch (Exception ex)
                {
                    exception_msg = starting_msg + ex.Message;
                    App.ShowWarningBox(exception_msg);
                    App.AppendLogEntry(parent_node, "Exception", ex.Message);
                }
                #endregion
            }

            /// <summary>
            /// Method to determine whether or not a sheet in a design file needs to be updated based
            /// differences between the original set of values and the current set of values.
            /// </summary>
            internal void SetFileModifiedFlags()
            {
                // Each DgnMetadata row is reset to unmodified and then re-marked, so the flags
                // reflect the current dataset. Rows whose design file does not exist on disk stay
                // unmodified and are therefore left out of any renumbering document.
                DataTable datatable = App.NavigatorDataSet.Tables["DgnMetadata"];
                foreach(DataRow datarow in datatable.Rows)
                {
                    #region Initialize.
                    datarow["FileModified"] = false;
                    // Filename is cast directly to string and then normalised to backslashes with
                    // a single leading backslash before it is joined to the project root. For
                    // example, "plans/a.dgn" becomes "\plans\a.dgn".
                    string relative_filename = (string)datarow["Filename"];
                    relative_filename = relative_filename.Replace("/", "\\");
                    if (relative_filename[0] != '\\')
                    {
                        relative_filename = "\\" + relative_filename;
                    }
                    string design_filename = App.MainForm.NavigatorRootProjectFolder + relative_filename;
                    #endregion
                    if (System.IO.File.Exists(design_filename))
                    {
                        #region Check for any modifications to an existing sheet.
                        bool at_least_one_sheet_modified = false;
                        // A file counts as modified as soon as one sheet's current field string
                        // differs from the OriginalFieldString captured earlier; the loop stops at
                        // the first difference.
                        DataRow[] sheet_rows = datarow.GetChildRows("DgnSheet");
                        foreach (DataRow sheet_row in sheet_rows)
                        {
                            string field_string = App.Navigator.BuildDataSet.GetSheetRowFieldString(sheet_row);
                            string orig_field_string = (string)sheet_row["OriginalFieldString"];
                            if (field_string != orig_field_string)
                            {
                                datarow["FileModified"] = true;
                                at_least_one_sheet_modified = true;
                                break;
                            }
                        }
                        #endregion
                        #region Update Sheet Number Reference text.
                        // The reference text check runs only when no sheet field changed, because
                        // the flag is already set otherwise, and only when the user chose to
                        // update sheet number references.
                        if ((!at_least_one_sheet_modified)
                          && (App.MainForm.UpdateSheetNumberReferences))
                        {
                            #region Build a string of all worksets in the current dgn file.
                            string sheet_reference_list = "";
                            DataRow[] model_rows = datarow.GetChildRows("DgnModel");
                            foreach (DataRow model_row in model_rows)
                            {
                                // Each model's SheetNumberReferences value is split on '['. A
                                // token is appended with a leading '[' only if it does not already
                                // occur anywhere in the list, so the duplicate test is by
                                // substring. For "[1-2[3", the empty first token is skipped
                                // because IndexOf of an empty string returns 0, which gives
                                // "[1-2[3". A space separates the text added for each model.
                                string ws = model_row["SheetNumberReferences"].ToString();
                                string[] tokens = ws.Split('[');
                                foreach(string token in tokens)
                                {
                                    if (sheet_reference_list.IndexOf(token) < 0)
                                    {
                                        sheet_reference_list = sheet_reference_list + "[" + token;
                                    }
                                }
                                sheet_reference_list = sheet_reference_list.Trim();
                                sheet_reference_list = sheet_reference_list + " ";
                            }
                            sheet_reference_list = sheet_reference_list.Trim();
                            #endregion
                            #region Check for a match with the old sheet numbers.
                            if (sheet_reference_list.Length > 0)
                            {
                                string[] check_sheet_list = sheet_reference_list.Split('[');
                                bool at_least_one_match_found = false;
                                // Every row of the SheetMetadata table is tested, not only this
                                // file's sheets. The file is marked when its reference text
                                // contains the original number of any sheet whose number changed.
                                // Old and new numbers are compared ignoring case and surrounding
                                // spaces, but the search in the text is case-sensitive.
                                foreach (DataRow mdi_row in App.NavigatorDataSet.Tables["SheetMetadata"].Rows)
                                {
                                    string old_sheet_number = mdi_row["OriginalSheetNumber"].ToString().Trim();
                                    string new_sheet_number = mdi_row["SheetNumber"].ToString().Trim();
                                    if ((old_sheet_number.Length > 0)
                                        && (old_sheet_number.ToUpper() != new_sheet_number.ToUpper()))
                                    {
                                        foreach (string test_sheet_number in check_sheet_list)
                                        {
                                            // A direct substring hit marks the file. Otherwise, a
                                            // hyphenated number is retried with spacing variants.
                                            if (test_sheet_number.IndexOf(old_sheet_number) >= 0)
                                            {
                                                datarow["FileModified"] = true;
                                                at_least_one_match_found = true;
                                                break;
                                            }
                                            else if (old_sheet_number.IndexOf("-") >= 0)
                                            {
                                                // Spaces are removed from the old number, and that
                                                // space-free form is kept for the remaining tokens.
                                                // Each hyphen is then tried as " -", "- " and " - ",
                                                // so "2-15" is tried as "2 -15", "2- 15" and "2 -
                                                // 15".
                                                old_sheet_number = old_sheet_number.Replace(" ", "");
                                                string sheet_number = old_sheet_number.Replace("-", " -");
                                                if (test_sheet_number.IndexOf(sheet_number) >= 0)
                                                {
                                                    datarow["FileModified"] = true;
                                                    at_least_one_match_found = true;
                                                    break;
                                                }
                                                sheet_number = old_sheet_number.Replace("-", "- ");
                                                if (test_sheet_number.IndexOf(sheet_number) >= 0)
                                                {
                                                    datarow["FileModified"] = true;
                                                    at_least_one_match_found = true;
                                                    break;
                                                }
                                                sheet_number = old_sheet_number.Replace("-", " - ");
                                                if (test_sheet_number.IndexOf(sheet_number) >= 0)
                                                {
                                                    datarow["FileModified"] = true;
                                                    at_least_one_match_found = true;
                                                    break;
                                                }
                                            }
                                        }
                                        // The inner break only leaves the token loop; this break
                                        // stops scanning further renumbered sheets once the file
                                        // is marked.
                                        if (at_least_one_match_found) break;
                                    }
                                }
                            }
                            #endregion
                        }
                        #endregion
                    }
                }
            }

            /// <summary>
            /// Method to create file list.
            /// </summary>
            /// <param name="xmldoc">XmlDocument containing the pertinent information.</param>
            /// <param name="filepath">Filepath to create the file.</param>
            internal void CreateRenumberingFileList(XmlDocument xmldoc, string filepath)
            {
                #region Initialize.
                FileInfo file_info = null;
                StreamWriter stream_writer = null;
                //Delete the file if it already exists.
                try
                {
                    // An existing file is deleted first, and a failure to delete is ignored;
                    // CreateText below creates or overwrites the file either way.
                    if (File.Exists(filepath)) File.Delete(filepath);
                }
                catch
                {
                }
                #endregion
                try
                {
                    #region Open the file stream.
                    file_info = new FileInfo(filepath);
                    // Any failure while opening the file or selecting nodes is swallowed, leaving
                    // an empty or partial list and no error for the caller.
                    stream_writer = file_info.CreateText();
                    #endregion
                    #region Write the data to the file.
                    //Select the nodes.
                    XmlNodeList xnl = xmldoc.SelectNodes("/RenumberingMetadata/Files/File");
                    if (xnl != null)
                    {
                        string s;
                        // Writes one absolute path per line, in the document's File order; a File
                        // node whose attribute cannot be read is skipped.
                        foreach (XmlNode xn in xnl)
                        {
                            try
                            {
                                s = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(xn, "fullpath");
                                stream_writer.WriteLine(s);
                            }
                            catch
                            {
                            }
                        }
                    }
                    #endregion
                }
                catch
                {
                }
                #region Close the file.
                try
                {
                    // The stream is closed outside the write try, so a partial list is still
                    // flushed after a write error; a failure here is ignored too.
                    if (stream_writer != null)
                    {
                        stream_writer.Flush();
                        stream_writer.Close();
                    }
                }
                catch
                {
                }
                stream_writer = null;
                file_info = null;
                #endregion
            }

            /// <summary>
            /// Method to create the renumbering xml document.
            /// </summary>
            /// <returns>XmlDocument object.</returns>
            internal XmlDocument CreateRenumberingXmlDocument()
            {
                #region Initialize.
                string max_ms_version = App.SendMessage("GetVersionNumber");
                string selected_sheet_component = "";
                // Index 0 of the component list means all components and leaves the filter empty.
                // A higher index restricts the sheets written to those whose SheetComponent equals
                // the shown text, ignoring case.
                if (App.MainForm.NavigatorView.cboComponents.SelectedIndex > 0)
                {
                    selected_sheet_component = App.MainForm.NavigatorView.cboComponents.Text;
                }
                #endregion
                #region Create the RenumberingMetadata document and root nodes.
                XmlDocument xmldoc = new XmlDocument();
                xmldoc.LoadXml("<?xml version=\"1.0\" encoding=\"utf-8\" ?><RenumberingMetadata index=\"\" />");
                // The index attribute records the navigator index the document was built from, and
                // every File node goes under the single Files element created next.
                BRIVABEX.Helpers.XmlHelper.SetAttributeValue(xmldoc, "/RenumberingMetadata", "index", App.MainForm.CurrentNavigatorIndexFullPath);
                XmlNode renumbering_metadata_node = xmldoc.SelectSingleNode("/RenumberingMetadata");
                //Create Files node.
                XmlNode files_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(renumbering_metadata_node, "Files");
                #endregion
                #region Loop through the dgn files for this index.
                //Get the DgnMetadata table.
                DataTable datatable = this.App.NavigatorDataSet.Tables["DgnMetadata"];
                //Loop through the rows.
                foreach(DataRow datarow in datatable.Rows)
                {
                    //Get the FileModified flag.
                    bool modified = GetDataColumnAsBool(datarow, "FileModified");
                    //If the file has been modified, write out the appropriate renumbering info.
                    if (modified)
                    {
                        #region Create the File node.
                        // The path is normalised the same way as in SetFileModifiedFlags, so
                        // fullpath is the same absolute path that was checked on disk there and
                        // later looked up by ApplyRenumberingChangesToCurrentDgnOnly.
                        string rel_filename = GetDataColumnAsString(datarow, "Filename");
                        rel_filename = rel_filename.Replace("/", "\\");
                        if (rel_filename[0] != '\\') rel_filename = "\\" + rel_filename;
                        string abs_filename = App.MainForm.NavigatorRootProjectFolder + rel_filename;

                        string metadata_xml = "";
                        // The embedded SheetNodeVersion03 template is reloaded for each modified
                        // file. Its inner XML seeds every SheetMetadata node, so each sheet starts
                        // from the same template content before the wrapper overwrites its values.
                        metadata_xml = AssemblyHelper.GetEmbeddedResource("BRIVABEX.SheetInfo.XmlTemplates.NavigatorIndex.SheetNodeVersion03.xml");
                        XmlDocument temp_xmldoc = new XmlDocument();
                        temp_xmldoc.LoadXml(metadata_xml);
                        string new_sheet_metadata_inner_xml = temp_xmldoc.SelectSingleNode("/SheetMetadata").InnerXml;

                        // A File node is added for every modified file even if the component
                        // filter then skips all of its sheets, which leaves an empty File node.
                        XmlNode file_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(files_node, "File");
                        BRIVABEX.Helpers.XmlHelper.AppendAttribute(file_node, "fullpath", abs_filename);
                        #endregion
                        #region Loop through the sheets for the current dgn file.
                        DataRow[] mdi_nodes = datarow.GetChildRows("DgnSheet");
                        foreach (DataRow mdi_node in mdi_nodes)
                        {
                            //Check only for the currently selected sheet component if not "All..."
                            if (selected_sheet_component.Length > 0)
                            {
                                string test_sheet_component = GetDataColumnAsString(mdi_node, "SheetComponent");
                                if (selected_sheet_component.ToUpper() != test_sheet_component.ToUpper())
                                {
                                    //Bypass this sheet.
                                    continue;
                                }
                            }
                            #region Create the SheetMetadata node & initialize the SheetNode wrapper version 03.
                            XmlNode sheet_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(file_node, "SheetMetadata");
                            sheet_node.InnerXml = new_sheet_metadata_inner_xml;
                            // original_sheet_number keeps the number as it was before renumbering,
                            // next to the new values written below.
                            string orig_sheet_number = GetDataColumnAsString(mdi_node, "OriginalSheetNumber");
                            BRIVABEX.Helpers.XmlHelper.AppendAttribute(sheet_node, "original_sheet_number", orig_sheet_number);
                            //Log the model name associated with each sheet (used for logging purposes only).
                            BRIVABEX.Helpers.XmlHelper.AppendAttribute(sheet_node, "model", GetDataColumnAsString(mdi_node, "ModelName"));
                            #region Add the revision block changes.
                            // SelectedForRevision is cast directly rather than read through
                            // GetDataColumnAsBool, so a null or non-boolean value throws out of
                            // this method instead of defaulting to false. When it is true, a
                            // RevBlockText child carries the revision date, author and
                            // description.
                            if ((bool)(mdi_node["SelectedForRevision"]) == true)
                            {
                                XmlNode rev_block_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(sheet_node, "RevBlockText");
                                BRIVABEX.Helpers.XmlHelper.AppendAttribute(rev_block_node, "rev_date", GetDataColumnAsString(mdi_node, "SheetRevisionDate"));
                                BRIVABEX.Helpers.XmlHelper.AppendAttribute(rev_block_node, "rev_by", GetDataColumnAsString(mdi_node, "SheetRevisionBy"));
                                BRIVABEX.Helpers.XmlHelper.AppendAttribute(rev_block_node, "rev_description", GetDataColumnAsString(mdi_node, "SheetRevisionDescription"));
                            }
                            #endregion
                            // The values below are written through the Version03 wrapper around
                            // sheet_node. Booleans come through GetDataColumnAsBool and strings
                            // through GetDataColumnAsString, so a missing column becomes false or
                            // an empty string instead of an error.
                            Version03 sheet_node_wrapper = new Version03(sheet_node);
                            #endregion
                            #region Add the sheet metadata.
                            sheet_node_wrapper.SetSheetNumber(GetDataColumnAsString(mdi_node, "SheetNumber"));
                            sheet_node_wrapper.SetSheetRevision(GetDataColumnAsString(mdi_node, "SheetRevision"));
                            sheet_node_wrapper.SetSheetDescription(GetDataColumnAsString(mdi_node, "SheetDescription1"), GetDataColumnAsString(mdi_node, "SheetDescription2"));
                            sheet_node_wrapper.SetProjectDescription(GetDataColumnAsString(mdi_node, "ProjectDescription1"), GetDataColumnAsString(mdi_node, "ProjectDescription2"));
                            sheet_node_wrapper.SetCounty(GetDataColumnAsString(mdi_node, "County1"), GetDataColumnAsString(mdi_node, "County2"));
                            sheet_node_wrapper.SetFPI(GetDataColumnAsString(mdi_node, "FPI1"), GetDataColumnAsString(mdi_node, "FPI2"));
                            sheet_node_wrapper.SetStateRoadNumber(GetDataColumnAsString(mdi_node, "StateRoadNumber"));
                            sheet_node_wrapper.SetSheetComponent(GetDataColumnAsString(mdi_node, "SheetComponent"));
                            sheet_node_wrapper.SetSheetComponentSequence(GetDataColumnAsString(mdi_node, "SheetComponentSequence"));
                            sheet_node_wrapper.SetSheetType(GetDataColumnAsString(mdi_node, "SheetType"));
                            sheet_node_wrapper.SetPrintStyle(GetDataColumnAsString(mdi_node, "PrintStyle"));
                            sheet_node_wrapper.SetPlot(GetDataColumnAsBool(mdi_node, "Plot"));
                            sheet_node_wrapper.SetObsolete(GetDataColumnAsBool(mdi_node, "Obsolete"));
                            sheet_node_wrapper.SetDigitalSignature(GetDataColumnAsString(mdi_node, "DigitalSignature"));
                            sheet_node_wrapper.SetEngineeringRecord(GetDataColumnAsString(mdi_node, "EngineeringRecord"));
                            #endregion
                            #region Add the Plot Points Shape.
                            // Each shape gets four corner points, numbered 1 to 4, with the X, Y
                            // and Z values passed as separate strings.
                            sheet_node_wrapper.SetPlotPoint(1, GetDataColumnAsString(mdi_node, "PlotPoint1X"), GetDataColumnAsString(mdi_node, "PlotPoint1Y"), GetDataColumnAsString(mdi_node, "PlotPoint1Z"));
                            sheet_node_wrapper.SetPlotPoint(2, GetDataColumnAsString(mdi_node, "PlotPoint2X"), GetDataColumnAsString(mdi_node, "PlotPoint2Y"), GetDataColumnAsString(mdi_node, "PlotPoint2Z"));
                            sheet_node_wrapper.SetPlotPoint(3, GetDataColumnAsString(mdi_node, "PlotPoint3X"), GetDataColumnAsString(mdi_node, "PlotPoint3Y"), GetDataColumnAsString(mdi_node, "PlotPoint3Z"));
                            sheet_node_wrapper.SetPlotPoint(4, GetDataColumnAsString(mdi_node, "PlotPoint4X"), GetDataColumnAsString(mdi_node, "PlotPoint4Y"), GetDataColumnAsString(mdi_node, "PlotPoint4Z"));
                            #endregion
                            #region Add the State Plane Points Shape.
                            sheet_node_wrapper.SetStatePlanePoint(1, GetDataColumnAsString(mdi_node, "StatePlanePoint1X"), GetDataColumnAsString(mdi_node, "StatePlanePoint1Y"), GetDataColumnAsString(mdi_node, "StatePlanePoint1Z"));
                            sheet_node_wrapper.SetStatePlanePoint(2, GetDataColumnAsString(mdi_node, "StatePlanePoint2X"), GetDataColumnAsString(mdi_node, "StatePlanePoint2Y"), GetDataColumnAsString(mdi_node, "StatePlanePoint2Z"));
                            sheet_node_wrapper.SetStatePlanePoint(3, GetDataColumnAsString(mdi_node, "StatePlanePoint3X"), GetDataColumnAsString(mdi_node, "StatePlanePoint3Y"), GetDataColumnAsString(mdi_node, "StatePlanePoint3Z"));
                            sheet_node_wrapper.SetStatePlanePoint(4, GetDataColumnAsString(mdi_node, "StatePlanePoint4X"), GetDataColumnAsString(mdi_node, "StatePlanePoint4Y"), GetDataColumnAsString(mdi_node, "StatePlanePoint4Z"));
                            #endregion
                        }
                        #endregion
                    }
                }
                #endregion
                #region Insert Update Sheet Number Reference changes.
                // The find-and-replace block is added only when reference updating is on and at
                // least one sheet number changed; an empty string from the helper means there are
                // no replacements.
                if (App.MainForm.UpdateSheetNumberReferences)
                {
                    /*
                     * This relies on the fact that the App.NavigatorDataSet.Table["SheetMetadata"]
                     * data only contains changes for updated index files - that is, sheet numbers 
                     * on sheets that were added to the index are not in this datatable.  There
                     * is no need to check for this.  The end result will only be the changes
                     * at hand.
                     */
                    string xml = GetUpdateSheetReferencesXml();
                    if (xml.Length > 0)
                    {
                        XmlNode update_sheet_number_references_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(renumbering_metadata_node, "UpdateSheetNumberReferences");
                        update_sheet_number_references_node.InnerXml = xml;
                    }
                }
                #endregion
                //Return the new document.
                return xmldoc;
            }

            private string GetDataColumnAsString(DataRow datarow, string col_name)
            {
                string retval = "";
                try
                {
                    // DBNull converts to an empty string through ToString, and a missing column
                    // throws and is swallowed, so callers always get a non-null string.
                    retval = datarow[col_name].ToString();
                }
                catch
                {
                }
                return retval;
            }

            private bool GetDataColumnAsBool(DataRow datarow, string col_name)
            {
                bool retval = false;
                try
                {
                    // This is a direct cast, so DBNull, a missing column or a non-boolean value
                    // throws, and the result stays false.
                    retval = (bool)datarow[col_name];
                }
                catch
                {
                }
                return retval;
            }

            /// <summary>
            /// Method to return a string containing the Update Sheet Number Reference engine xml.
            /// </summary>
            /// <returns>String containing the Update Sheet Number Reference engine xml.</returns>
            private string GetUpdateSheetReferencesXml()
            {
                // Builds a FindAndReplaceText element holding a SearchCriteria copy from the
                // settings and a ReplaceText list of old and new Text pairs.
                XmlDocument xmldoc = new XmlDocument();
                xmldoc.LoadXml("<FindAndReplaceText />");
                XmlNode fart_node = xmldoc.SelectSingleNode("/FindAndReplaceText");

                /*
                 * This relies on the fact that the App.NavigatorDataSet.Table["SheetMetadata"]
                 * data only contains changes for updated index files - that is, sheet numbers 
                 * on sheets that were added to the index are not in this datatable.  There
                 * is no need to check for this.  The end result will only be the changes
                 * at hand.
                 */
                XmlNode search_criteria_node = App.SettingsMetaData.SelectSingleNode("/SheetInfoSettingsMetaData/SearchCriteria/SheetNumberReferences");
                XmlNode tmp = BRIVABEX.Helpers.XmlHelper.CreateChildNode(fart_node, "SearchCriteria");
                // The search criteria are copied unchanged from the SheetNumberReferences node of
                // the settings.
                tmp.InnerXml = search_criteria_node.InnerXml;
                XmlNode rt = BRIVABEX.Helpers.XmlHelper.CreateChildNode(fart_node, "ReplaceText");
                bool at_least_one_text_entry = false;
                foreach (DataRow datarow in App.NavigatorDataSet.Tables["SheetMetadata"].Rows)
                {
                    string orig_sheet_number = datarow["OriginalSheetNumber"].ToString().Trim();
                    string new_sheet_number = datarow["SheetNumber"].ToString().Trim();
                    // Only rows whose original number is non-empty and differs from the new one,
                    // ignoring case and surrounding spaces, produce a replacement.
                    if ((orig_sheet_number.Length > 0)
                        && (orig_sheet_number.ToUpper() != new_sheet_number.ToUpper()))
                    {
                        //Compensate for the fact that sub-sheet numbers are split.
                        //Get the sheetnumber segments.
                        string subsheet = "";
                        string mainsheet = "";
                        string suffix = "";
                        // The original number is split into sub-sheet, main sheet and suffix
                        // segments; a row whose main segment comes back empty produces no entry.
                        App.SheetInfo.GetSheetNumberSegments(orig_sheet_number, out subsheet, out mainsheet, out suffix);
                        if (mainsheet.Length > 0)
                        {
                            if (subsheet.Length > 0)
                            {
                                //This is a sub-sheet.
                                XmlNode text_node_01 = BRIVABEX.Helpers.XmlHelper.CreateChildNode(rt, "Text");
                                // For a sub-sheet, the old text is rebuilt as sub-sheet, hyphen,
                                // main sheet and suffix, so segments "A", "12" and "" give "A-12",
                                // which is replaced by the new number unchanged.
                                BRIVABEX.Helpers.XmlHelper.AppendAttribute(text_node_01, "old", subsheet + "-" + mainsheet + suffix);
                                BRIVABEX.Helpers.XmlHelper.AppendAttribute(text_node_01, "new", new_sheet_number);
                            }
                            else
                            {
                                //This is a main sheet.
                                XmlNode text_node_02 = BRIVABEX.Helpers.XmlHelper.CreateChildNode(rt, "Text");
                                // A main sheet gets a leading space on both the old and the new
                                // text. Main "12" with suffix "B" renumbered to "15" yields " 12B"
                                // replaced by " 15", which does not match the "12B" inside
                                // "A-12B", where a hyphen precedes it.
                                BRIVABEX.Helpers.XmlHelper.AppendAttribute(text_node_02, "old", " " + mainsheet + suffix);
                                BRIVABEX.Helpers.XmlHelper.AppendAttribute(text_node_02, "new", " " + new_sheet_number);
                            }
                            at_least_one_text_entry = true;
                        }
                    }
                }
                // The document has no declaration, so its InnerXml is the FindAndReplaceText
                // element itself, which the caller sets as the inner XML of the
                // UpdateSheetNumberReferences node.
                if (at_least_one_text_entry) return xmldoc.InnerXml;
                return "";
            }
        }
    }
}
