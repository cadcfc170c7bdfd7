using System.Data;
using System.Xml;
using BRIVABEX.Helpers;

namespace BRIVABEX.SheetInfo.Methods
{
    /// <summary>
    /// The SheetInfo members the add-in's navigator calls that 212's copy of the class lacks (declared nowhere;
    /// written from their calls): the sheet-set order with a print order, the sheet row's print order, and the print
    /// organizer's style list and print set. The host's Print Organizer API is not held by the host stand-in: the
    /// style list is the settings' PrintStyles (the styles the project's print organizer carries), and creating the
    /// print set reports that the organizer is not at hand.
    /// </summary>
    internal partial class SheetInfo
    {
        /// <summary>The sheet-set order (CC.DDD.filename) and the print order it gives the sheet (the same key).</summary>
        internal string GetSheetSetDgnOrder(string sheet_number, string dgn_fullpath, out int component_id, out string print_order)
        {
            string order = GetSheetSetDgnOrder(sheet_number, dgn_fullpath, out component_id);
            print_order = order;
            return order;
        }

        internal void SetSheetPrintOrder(DataRow sheet_row, string print_order)
        {
            sheet_row["SheetPrintOrder"] = print_order;
        }

        /// <summary>The print styles a sheet may name: an empty choice, then the settings' PrintStyles/PrintStyle names.</summary>
        internal void PrintOrganizer_CreateAvailablePrintStylesList(System.Collections.IList items)
        {
            items.Clear();
            items.Add("");
            XmlNodeList nodes = App.SettingsMetaData == null ? null
                : App.SettingsMetaData.SelectNodes("/SheetInfoSettingsMetaData/PrintStyles/PrintStyle");
            if (nodes == null) return;
            foreach (XmlNode node in nodes)
            {
                string name = XmlHelper.GetAttributeValue(node, "name");
                if (name.Length > 0) items.Add(name);
            }
        }

        internal void PrintOrganizer_CreatePrintSet()
        {
            App.ShowMessageBox("The host's Print Organizer is not available: no print set was created.");
        }
    }
}
