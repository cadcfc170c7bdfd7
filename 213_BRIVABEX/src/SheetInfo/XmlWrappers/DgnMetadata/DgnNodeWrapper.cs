/*
 * Wraps one design-file node of the index XML for edits that apply to all of its sheets.
 */
using System.Windows.Forms;
using System.Xml;

namespace BRIVABEX.SheetInfo.XmlWrappers.DgnMetadata
{
    class DgnNodeWrapper
    {
        internal Application App;
        internal XmlNode DgnNode;

        internal DgnNodeWrapper(Application app, XmlNode dgn_node)
        {
            App = app;
            DgnNode = dgn_node;
        }

        internal void SetAllSheetsMarked(bool marked)
        {
            // Only direct SheetMetadata children are touched; each gets marked set to the text
            // "True" or "False".
            string xp_sheets = "./SheetMetadata";
            XmlNodeList input_sheets = DgnNode.SelectNodes(xp_sheets);

            foreach (XmlNode sheet in input_sheets)
            {
                if (marked)
                {
                    Helpers.XmlHelper.SetAttributeValue(sheet, "marked", "True");
                }
                else
                {
                    Helpers.XmlHelper.SetAttributeValue(sheet, "marked", "False");
                }
            }
        }
    }
}
