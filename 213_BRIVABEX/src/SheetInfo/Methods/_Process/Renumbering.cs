/*
 * Applies pending sheet renumbering to design files during a batch run. Initialize loads an
 * optional renumbering XML from the host temp folder, keeps its sheet-reference find-and-replace
 * block and queues every listed file for processing. For each processed file,
 * ApplyRenumberingChanges finds that file's entry and matches each listed sheet to a sheet in the
 * file's metadata by its four plot corner points. It then overwrites the matched sheet's fields
 * and revision block through the metadata wrappers and saves the result via the host. When no
 * renumbering file exists, Doc stays null and later calls return without changes.
 */
using System;
using System.IO;
using System.Xml;

using System.Windows.Forms;
using Bentley.Interop.MicroStationDGN;

using BRIVABEX.Helpers;
using BRIVABEX.SheetInfo.XmlWrappers;

namespace BRIVABEX.SheetInfo.Methods._Process
{
    class Renumbering
    {
        internal Application App;
        internal XmlDocument Doc;
        internal string DocPath = "";
        internal string UpdateSheetReferencesXml = "";

        #region Initialization

        internal Renumbering(Application app)
        {
            this.App = app;
        }

        internal void Initialize()
        {
            // The file name is appended directly, so HostTempFolderPath must already end with a
            // path separator.
            string fullpath = this.App.HostTempFolderPath + "SheetInfo_Renumbering.xml";
            if (!File.Exists(fullpath)) { return; }

            this.Doc = new XmlDocument();
            this.Doc.Load(fullpath);
            this.DocPath = fullpath;

            string XPath = "/RenumberingMetadata/UpdateSheetNumberReferences/FindAndReplaceText";
            this.UpdateSheetReferencesXml = "";
            try
            {
                XmlNode node = this.Doc.SelectSingleNode(XPath);
                if (node != null)
                {
                    // The whole FindAndReplaceText element is kept as text so it can be sent to
                    // the host unchanged. A failed or empty lookup leaves the string empty, and
                    // then no reference update is sent.
                    this.UpdateSheetReferencesXml = node.OuterXml;
                }
            }
            catch
            {
                this.UpdateSheetReferencesXml = "";
            }

            XPath = "/RenumberingMetadata/Files/File";

            // The document is read through App.Process.Renumbering rather than this, so this
            // instance must already be the one stored there when Initialize runs.
            XmlNodeList file_nodes = this.App.Process.Renumbering.Doc.SelectNodes(XPath);
            foreach (XmlNode n in file_nodes)
            {
                string dgn_path = XmlHelper.GetAttributeValue(n, "fullpath");
                // Every File entry's fullpath is handed to the batch start-up list, one call per
                // entry.
                App.Process.CMBATCH_STARTUP.AddToFilesToProcess(dgn_path);
            }
        }
        #endregion

        #region Apply Renumbering Changes

        internal string ApplyRenumberingChanges(XmlNode index_dgn_node, string dgn_path)
        {
            if (App.Process.Renumbering.Doc == null) { return ""; }

            XmlDocument dgn_metadata;
            XmlNode metadata_file_node;
            XmlNodeList renumbering_sheet_nodes;
            string dgn_metadata_nodes;
            bool renumber_flag;
            string XPath;

            #region Initialize:  Update Sheet Reference Info, Create file nodes, Get dgn metadata nodes

            // Update Sheet Number references in Model Detail Tables and dgnlibs
            if (this.UpdateSheetReferencesXml.Length > 0)
            {
                // This is sent on every call while a document is loaded, which means once per
                // processed file and before the check on whether this file is listed.
                this.App.SendMessage("UpdateSheetNumberReferences:" + this.UpdateSheetReferencesXml);
            }

            // Get the renumbering node for the current dgn file
            metadata_file_node = null;
            // The throws are used as jumps to the catch. A read-only design file, or one whose
            // path is not listed under Files (compared in lower case), returns "", telling the
            // caller to load the metadata without renumbering.
            try
            {
                string read_only = this.App.SendMessage("GetDesignFileReadOnly");
                if (read_only.ToUpper() == "TRUE") { throw new Exception(); }

                XPath = "/RenumberingMetadata/Files/File";
                XPath += "[translate(@fullpath, 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz') = ";
                XPath += XmlHelper.CleanXpath(dgn_path.ToLower()) + "]";
                metadata_file_node = App.Process.Renumbering.Doc.SelectSingleNode(XPath);
                if (metadata_file_node == null) { throw new Exception(); }
            }
            catch 
            {
                return "";
            }


            // Load node for editing
            dgn_metadata_nodes = this.App.SendMessage("LoadDgnMetadataAllModels");
            dgn_metadata = this.App.SheetInfo.LoadDgnMetadataDocument(dgn_metadata_nodes);
            // Unlike the checks above, this exception is not caught here and reaches the caller.
            if (dgn_metadata == null) { throw new Exception(); }

            renumbering_sheet_nodes = metadata_file_node.SelectNodes("./SheetMetadata");
            // When the file's entry has no SheetMetadata children, nothing is renumbered and the
            // loaded metadata text is returned unsaved.
            if (renumbering_sheet_nodes == null) { return dgn_metadata_nodes; }

            // Determine matches and renumber
            renumber_flag = false;
            foreach (XmlNode r_node in renumbering_sheet_nodes)
            {
                // Each sheet is matched and updated on its own. An exception on one sheet is
                // swallowed, and the remaining sheets are still processed.
                try
                {
                    XmlNode md_node = GetMatchingSheetNode(dgn_metadata, r_node);
                    if (md_node == null) { continue; }
                    UpdateSheetNode(md_node, r_node);
                    renumber_flag = true;
                }
                catch
                {
                }
            }

            if (renumber_flag)
            {
                // The host saves only when at least one sheet changed, and its reply replaces the
                // loaded text as the return value.
                dgn_metadata_nodes = this.App.SendMessage("SaveDgnMetadataAllModels:" + dgn_metadata.OuterXml);
            }

            return dgn_metadata_nodes;
            #endregion
        }

        /// <summary>
        /// When the renumbering node names a model, the search is limited to that model's sheets.
        /// The first sheet whose PlotCoordinates points equal the Shape points is returned, or null
        /// if none match.
        /// </summary>
        internal XmlNode GetMatchingSheetNode(XmlDocument dgn_metadata, XmlNode renumbering_sheet_node)
        {
            XmlNode matching_node = null;
            XmlNode shape_node, prev_shape_node;
            string xpath;

            shape_node = renumbering_sheet_node.SelectSingleNode("./SheetLocation/Plot/Shape");
            string model_name = XmlHelper.GetAttributeValue(renumbering_sheet_node, ".", "model");
            
            xpath = "/DgnMetadata/SheetMetadata";
            if (model_name.Length > 0) { xpath += "[@model=" + XmlHelper.CleanXpath(model_name) + "]"; }

            XmlNodeList sheet_nodes = dgn_metadata.SelectNodes(xpath);
            foreach (XmlNode n in sheet_nodes)
            {
                prev_shape_node = n.SelectSingleNode("./PlotCoordinates");
                if (PointNodesMatch(shape_node, prev_shape_node))
                {
                    matching_node = n;
                    break;
                }
            }
            return matching_node;
        }

        private bool PointNodesMatch(XmlNode test_node_1, XmlNode test_node_2)
        {
            // Points with order 1 to 4 are compared pair by pair, and all four must match for the
            // shapes to count as equal.
            for (int i = 1; i <= 4; i++)
            {
                XmlNode p1 = test_node_1.SelectSingleNode("./Point[@order='" + i.ToString() + "']");
                XmlNode p2 = test_node_2.SelectSingleNode("./Point[@order='" + i.ToString() + "']");
                if (!AttributesXYZMatch(p1, p2)) { return false; }
            }
            return true;
        }

        private bool AttributesXYZMatch(XmlNode point_node_1, XmlNode point_node_2)
        {
            // The parsed values are compared exactly: "10.5" and "10.50" match, but 10.5 and
            // 10.5000001 do not. A missing point or attribute, or unparsable text, throws inside
            // the try and counts as no match. Parse uses the current culture.
            try
            {
                double d1, d2;
                d1 = Double.Parse(point_node_1.Attributes["x"].Value);
                d2 = Double.Parse(point_node_2.Attributes["x"].Value);
                if (d1 != d2) { return false; }
                d1 = Double.Parse(point_node_1.Attributes["y"].Value);
                d2 = Double.Parse(point_node_2.Attributes["y"].Value);
                if (d1 != d2) { return false; }
                d1 = Double.Parse(point_node_1.Attributes["z"].Value);
                d2 = Double.Parse(point_node_2.Attributes["z"].Value);
                if (d1 != d2) { return false; }
                return true;
            }
            catch { }
            return false;
        }

        internal void UpdateSheetNode(XmlNode dgn_metadata_sheet_node, XmlNode renumbering_sheet_node)
        {
            #region Initialize

            XmlNode rb_node;
            XmlWrappers.DgnMetadata.SheetNodeWrapper sheet = new XmlWrappers.DgnMetadata.SheetNodeWrapper(this.App, dgn_metadata_sheet_node);
            XmlWrappers.NavigatorIndex.SheetNode.Version03 r = new XmlWrappers.NavigatorIndex.SheetNode.Version03(renumbering_sheet_node);
            
            XmlWrappers.DgnMetadata.SheetDataField number_node = sheet.GetSheetNumber();
            XmlWrappers.DgnMetadata.SheetDataField sheet_description_node = sheet.GetSheetDescription();
            XmlWrappers.DgnMetadata.SheetDataField project_description_node = sheet.GetProjectDescription();
            XmlWrappers.DgnMetadata.SheetDataField route_node = sheet.GetRoadNumber();
            XmlWrappers.DgnMetadata.SheetDataField fpi_node = sheet.GetFPI();
            XmlWrappers.DgnMetadata.SheetDataField county_node = sheet.GetCounty();

            #endregion

            #region Update metadata for sheet
                        
            // The description, project description, county and FPI fields write to TextLines[1],
            // so each of those fields needs at least two text lines.
            number_node.TextLines[0].Text = r.GetSheetNumber();
            sheet_description_node.TextLines[0].Text = r.GetSheetDescriptionLine1();
            sheet_description_node.TextLines[1].Text = r.GetSheetDescriptionLine2();
            project_description_node.TextLines[0].Text = r.GetProjectDescriptionLine1();
            project_description_node.TextLines[1].Text = r.GetProjectDescriptionLine2();
            route_node.TextLines[0].Text = r.GetStateRoadNumber();
            county_node.TextLines[0].Text = r.GetCounty1();
            county_node.TextLines[1].Text = r.GetCounty2();
            fpi_node.TextLines[0].Text = r.GetFPI1();
            fpi_node.TextLines[1].Text = r.GetFPI2();

            // The text changes above only stage values on the field objects. SetSheetDataField
            // writes each field back into the sheet node.
            sheet.SetSheetDataField(number_node);
            sheet.SetSheetDataField(sheet_description_node);
            sheet.SetSheetDataField(project_description_node);
            sheet.SetSheetDataField(route_node);
            sheet.SetSheetDataField(county_node);
            sheet.SetSheetDataField(fpi_node);
            sheet.SetSheetRevision(r.GetSheetRevision());
            sheet.SetPlot(r.GetPlot());
            sheet.SetObsolete(r.GetObsolete());
            sheet.SetDigitalSignature(r.GetDigitalSignature());
            sheet.SetEngineeringRecord(r.GetEngineeringRecord());
            sheet.SetPrintStyle(r.GetPrintStyle());

            sheet.SetMarked(true);
            

            // The component folder comes from the current design file's path, trimmed and
            // upper-cased, not from the renumbering data.
            string path = App.SendMessage("GetCurrentDesignFilePath");
            string comp = App.SheetInfo.GetComponentFolderName(path);
            comp = comp.Trim().ToUpper();
            sheet.SetComponentFolder(comp);            
            #endregion

            #region Update revision blocks for current sheet

            rb_node = renumbering_sheet_node.SelectSingleNode("./RevBlockText");
            // A revision block is written only for a sheet that carries RevBlockText and is not
            // obsolete. Even then, at least one of date, author or description must be non-empty.
            if (rb_node == null) { return; }
            if (r.GetObsolete()) { return; }

            string snum = r.GetSheetNumber();
            int suffix = this.App.SheetInfo.GetSheetNumber(snum);
            string revision = r.GetSheetRevision();
            string rev_date = XmlHelper.GetAttributeValue(rb_node, "rev_date");
            string rev_by = XmlHelper.GetAttributeValue(rb_node, "rev_by");
            string rev_description = XmlHelper.GetAttributeValue(rb_node, "rev_description");
            if (rev_date.Length > 0 || rev_by.Length > 0 || rev_description.Length > 0)
            {
                sheet.SetRevisionBlockText(suffix, revision, rev_date, rev_by, rev_description);
            }
            #endregion
        }
        #endregion
    }
}
