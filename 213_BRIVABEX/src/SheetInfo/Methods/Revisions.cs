/*
 * Reads the plot flag and revision-block node from sheet XML nodes, and picks the next two-digit
 * revision level by searching the current navigator index held on App.MainForm.
 */
using System;
using System.Xml;
using System.Windows.Forms;

using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.Methods
{
    class Revisions
    {
        internal Application App;

        internal Revisions(Application app)
        {
            App = app;
        }

        internal bool GetSheetPlotFlag(XmlNode sheet_node)
        {
            bool sheet_plot_flag = true;

            // A missing Plot node makes InnerText throw on null, which is caught, so the flag
            // stays true; only text other than "yes" in any letter case turns it off.
            try
            {
                string node_plot = sheet_node.SelectSingleNode("./Plot").InnerText;

                if (node_plot.Trim().ToUpper() != "YES")
                {
                    sheet_plot_flag = false;
                }
            }
            catch
            {
            }

            return sheet_plot_flag;
        }

        internal XmlNode GetSheetRevBlockTextNode(XmlNode sheet_node)
        {
            XmlNode at_node = null;

            try
            {
                at_node = sheet_node.SelectSingleNode("./RevBlockText");
            }
            catch
            {
                at_node = null;
            }

            return at_node;
        }

        internal string GetNextRevisionLevel()
        {
            XmlNode sheet_node = null;
            string rev_level = "";
            int lvl = 20;

            // Checks levels 19 down to 1 and stops at the highest one some SheetMetadata carries,
            // then adds one: a highest of "03" gives "04", and finding none leaves lvl at 0, so
            // "01" is returned.
            do
            {
                lvl--;

                if (lvl == 0)
                {
                    break;
                }

                string xpath = "/KeySheetFiles/DgnMetadata/SheetMetadata[SheetRevision='" + lvl.ToString("00") + "']";

                sheet_node = App.MainForm.CurrentNavigatorIndex.SelectSingleNode(xpath);
            }
            while (sheet_node == null);

            lvl++;
            rev_level = lvl.ToString("00");

            return rev_level;
        }
    }
}
