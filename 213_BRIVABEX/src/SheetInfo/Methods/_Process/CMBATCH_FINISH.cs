/*
 * Handles the batch finish step for the sheet index. It records two snapshot paths in the log and
 * saves the index XML before and after processing. In between it stamps unstamped design files
 * with their write times, applies primary components and saves the index back to IndexFullPath.
 * Progress and errors go out as keyin strings through App.SendMessage, and both the early return
 * and the normal end send the batch EXIT keyin.
 */
using System;
using System.IO;
using System.Xml;

namespace BRIVABEX.SheetInfo.Methods._Process
{
    class CMBATCH_FINISH
    {
        internal Application App;

        internal CMBATCH_FINISH(Application app)
        {
            App = app;
        }

        internal void ReceivedMessage()
        {
            string lo1in1 = App.LogFolderPath + "01_BeforeApplyingPrimaryComponent.xml";
            string lo2in2 = App.LogFolderPath + "02_AfterApplyingPrimaryComponent.xml";

            App.Process.LogNode = App.AppendLogEntryNode("CMBATCH-FINISH", true);
            App.AppendLogEntry(App.Process.LogNode, lo1in1);
            App.AppendLogEntry(App.Process.LogNode, lo2in2);

            // Snapshot failures, including a null index, are swallowed so they cannot stop the
            // finish step.
            try
            {
                App.Index.IndexXmlDoc.Save(lo1in1);
            }
            catch
            {
            }


            try
            {
                App.SendMessage("SendKeyin:CADMANAGE BATCH LOG Finishing Sheet Navigator...");

                if (App.Index.IndexXmlDoc == null)
                {
                    App.SendMessage("SendKeyin:CADMANAGE BATCH EXIT");
                    return;
                }

                // update file time stamp metadata

                UpdateTimeStamps();

                App.SendMessage("SendKeyin:CADMANAGE BATCH LOG Apply primary component.");
                
                // A project index applies components from itself; any other type also passes
                // App.ProjectIndexPath.
                if (App.Index.IndexType.ToUpper() == "PROJECT")
                {
                    App.Index.PrimaryComponents.ApplyPrimaryComponent(App.Index.IndexXmlDoc);
                }
                else
                {
                    App.Index.PrimaryComponents.ApplyPrimaryComponent(App.Index.IndexXmlDoc, App.ProjectIndexPath);
                }

                App.Index.IndexXmlDoc.Save(App.Index.IndexFullPath);
            }
            catch (Exception ex)
            {
                // An error at any step before the save skips the rest of that block, but the after
                // snapshot and EXIT below still run.
                try
                {
                    App.SendMessage("SendKeyin:CADMANAGE BATCH LOG " + ex.Message);
                }
                catch
                {
                }
            }

            try
            {
                App.Index.IndexXmlDoc.Save(lo2in2);
            }
            catch
            {
            }
            
            App.SendMessage("SendKeyin:CADMANAGE BATCH EXIT");
        }

        internal void UpdateTimeStamps()
        {
            if (App.Index.IndexXmlDoc == null)
            {
                return;
            }

            // leave existing time stamps unchanged

            string xpath_select = "/KeySheetFiles/DgnMetadata[@stamp='']";

            // Matches only DgnMetadata nodes under the KeySheetFiles root whose stamp attribute
            // exists and is empty; nodes with no stamp attribute are not selected.
            XmlNodeList xml_nodes = App.Index.IndexXmlDoc.SelectNodes(xpath_select);

            string relative_file_path;
            string absolute_file_path;
            string stamp;

            foreach (XmlNode xml_node in xml_nodes)
            {
                relative_file_path = BRIVABEX.Helpers.XmlHelper.GetInnerText(xml_node, "./FileLocation/FilePath");
                absolute_file_path = App.GetAbsolutePath(App.ProjectFolderPath, relative_file_path);

                if (File.Exists(absolute_file_path))
                {
                    // Stored as a Windows file time in UTC (100-ns intervals since 1601) written
                    // as decimal text. Files that do not exist keep the empty stamp and are
                    // selected again on a later call.
                    stamp = File.GetLastWriteTimeUtc(absolute_file_path).ToFileTimeUtc().ToString();
                    BRIVABEX.Helpers.XmlHelper.SetAttributeValue(xml_node, "stamp", stamp);
                }
            }
        }
    }
}
