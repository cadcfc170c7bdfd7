/*
 * Reads plot and revision-block data from sheet nodes, and finds the next free revision level by
 * searching the current navigator index for two-digit SheetRevision values.
 */
using System;
using System.Xml;
using BRIVABEX.Geometry;
using BRIVABEX.Helpers;
using BRIVABEX.SheetInfo.Revisions.XmlWrappers;
using BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata;

namespace BRIVABEX.SheetInfo.Methods
{
    internal class Revisions
    {
        internal Application App;

        internal Revisions(Application app)
        {
            App = app;
        }

        /// <summary>
        /// A missing Plot element throws inside the try and leaves the default true. Any text other
        /// than "YES", compared after trimming and upper-casing, gives false.
        /// </summary>
        internal bool GetSheetPlotFlag(XmlNode sheet_node)
        {
            bool plot_flag = true;
            try
            {
                string sheet_plot_flag = sheet_node.SelectSingleNode("./Plot").InnerText;
                if (sheet_plot_flag.Trim().ToUpper() != "YES")
                {
                    plot_flag = false;
                }
            }
            catch { }
            return plot_flag;
        }

        internal XmlNode GetSheetRevBlockTextNode(XmlNode sheet_node)
        {
            XmlNode node = null;
            try
            {
                // Returns null both when the RevBlockText element is absent and when the query
                // throws.
                node = sheet_node.SelectSingleNode("./RevBlockText");
            }
            catch
            {
                node = null;
            }
            return node;
        }

        internal string GetNextRevisionLevel()
        {
            XmlNode sheet_node = null;
            string next_rev_level = "";
            // Searches downward from 19 to 01 and stops at the first level that any sheet uses. It
            // returns one above that level. For example, if the highest match is "03" the result
            // is "04". If nothing matches, the loop stops at 0 and the result is "01".
            int rev_level = 20;
            do
            {
                rev_level--;
                if (rev_level == 0)
                {
                    break;
                }
                string xpath = "/KeySheetFiles/DgnMetadata/SheetMetadata[SheetRevision='" + rev_level.ToString("00") + "']";
                sheet_node = App.MainForm.CurrentNavigatorIndex.SelectSingleNode(xpath);
            }
            while (sheet_node == null);
            rev_level++;
            next_rev_level = rev_level.ToString("00");
            return next_rev_level;
        }
    }
}
