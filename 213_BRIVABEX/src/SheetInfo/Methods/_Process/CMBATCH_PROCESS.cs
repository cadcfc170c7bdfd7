/*
 * Processes one design file in a batch run. It asks the host for the file's sheet metadata,
 * applying any pending renumbering first when an existing index is reused. It then merges that
 * metadata into the index XML, updating the file's record when reusing the index and appending a
 * new one otherwise. Finally it saves the index and tells the host to move to the next file. Each
 * file gets its own log node, stored in App.Process.LogNode and shared by every later log call.
 */
using System;
using System.Windows.Forms;
using System.Xml;

using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.Methods._Process
{
    class CMBATCH_PROCESS
    {
        internal Application App;

        internal CMBATCH_PROCESS(Application app)
        {
            this.App = app;
        }

        #region CMBATCH_PROCESS

        /// <summary>
        /// Any exception during logging or processing is swallowed, so the next-file keyin below is
        /// always sent and the batch keeps moving.
        /// </summary>
        internal void ReceivedMessage()
        {
            try
            {
                string path = App.SendMessage("GetCurrentDesignFilePath");
                App.Process.LogNode = App.AppendLogEntryNode("CMBATCH-PROCESS", true);

                string info = "Entered new design file: " + path;
                App.AppendLogEntry(App.Process.LogNode, info);

                System.Diagnostics.Process proc = System.Diagnostics.Process.GetCurrentProcess();
                info = "Memory useage: " + proc.PrivateMemorySize64.ToString();
                App.AppendLogEntry(App.Process.LogNode, info);

                EnteredNewDesignFile(path);
            }
            catch { }

            App.SendMessage("SendKeyin:CADMANAGE BATCH NEXT");
        }

        internal void EnteredNewDesignFile(string dgn_path)
        {
            #region Set up the dgn record node
            
            XmlNode index_dgn_node = null;
            string dgn_metadata = "";

            // The record is found by comparing relative paths in lower case on both sides;
            // translate is used because XPath 1.0 has no lower-case function. If the path is not
            // in the index, the file is skipped and nothing is saved.
            if (App.Process.UseExistingIndex)
            {
                // Grab relative path
                string rel_path = App.SendMessage("GetRelativeDesignFilePath");
                string XPath = "/KeySheetFiles/DgnMetadata/FileLocation/FilePath";
                XPath += "[translate(., 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz') = ";
                XPath += XmlHelper.CleanXpath(rel_path.ToLower()) + "]";

                App.AppendLogEntry(App.Process.LogNode, "Use Existing Index: " + XPath);
                XmlNode node = App.Index.IndexXmlDoc.SelectSingleNode(XPath);
                if (node == null) { return; }
                // FilePath sits under FileLocation, which sits under the file's DgnMetadata
                // record, so two ParentNode steps reach that record.
                index_dgn_node = node.ParentNode.ParentNode;

                // Instructs sheetinfo.xml to update metadata according to renumbering activities
                dgn_metadata = App.Process.Renumbering.ApplyRenumberingChanges(index_dgn_node, dgn_path);
                App.AppendLogEntry(App.Process.LogNode, "Applied Renumbering Changes");

            }

            // An empty result from renumbering means no change was applied: there was no document,
            // the file was read-only or the file was not listed. The metadata is then read
            // straight from the design file.
            if (dgn_metadata == "")
            {
                dgn_metadata = App.SendMessage("LoadDgnMetadataAllModels");
            }

            if (dgn_metadata == "") 
            {
                // Nothing contained in the dgn
                App.AppendLogEntry(App.Process.LogNode, "LoadDgnMetadataAllModels=nothing");
                return; 
            }
            #endregion


            XmlDocument sheet_metadata = this.App.SheetInfo.LoadDgnMetadataDocument(dgn_metadata);
            // Metadata text the document loader rejects ends processing for this file without
            // saving the index.
            if (sheet_metadata == null) { return; }

            XmlNodeList metadataCollection = sheet_metadata.SelectNodes("/DgnMetadata/SheetMetadata");
            App.AppendLogEntry(App.Process.LogNode, "SheetsFound=" + metadataCollection.Count.ToString());

            string innerxml = sheet_metadata.SelectSingleNode("/DgnMetadata").InnerXml; 

            if (App.Process.UseExistingIndex)
            {
                App.AppendLogEntry(App.Process.LogNode, "Update existing DgnMetadata node"); 
                App.Index.Build.UpdateDgnMetadataNode(index_dgn_node, innerxml);
            }

            else
            {
                App.AppendLogEntry(App.Process.LogNode, "Append new DgnMetadata node"); 
                index_dgn_node = App.Index.Build.AppendDgnMetadataNode(innerxml, dgn_path);
            }

            App.AppendLogEntry(App.Process.LogNode, "Append SheetMetadata nodes"); 
            App.Index.Build.AppendSheetMetadataNodes(index_dgn_node, innerxml);

            if (App.Process.Renumbering.Doc != null)
            {
                // While a renumbering document is loaded, the record's stamp attribute is blanked.
                XmlHelper.SetAttributeValue(index_dgn_node, "stamp", "");
            }

            // The whole index is written back once per processed file.
            App.Index.IndexXmlDoc.Save(App.Index.IndexFullPath);
            App.AppendLogEntry(App.Process.LogNode, "Processing finished and SheetInfo.xml saved to file");
        }
        #endregion
    }
}
