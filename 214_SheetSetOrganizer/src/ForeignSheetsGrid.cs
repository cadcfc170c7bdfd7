using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using PELTELIN.CADD.Common;

namespace SheetSetOrganizer
{
    /// <summary>
    /// The grid both foreign-sheet forms show: one row a foreign sheet (its file, read-only), with its sheet number,
    /// title, name, description and component (one of the default sheet components) edited in place.
    /// </summary>
    internal class ForeignSheetsGrid : DataGridView
    {
        private readonly List<ComponentsXMLData.ComponentData> components = Utilities.GetDefaultSheetComponents().ComponentsList;

        internal ForeignSheetsGrid()
        {
            Dock = DockStyle.Fill;
            AllowUserToAddRows = false;
            AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells;
            Columns.Add(new DataGridViewTextBoxColumn { Name = "FilePath", HeaderText = "File", ReadOnly = true });
            Columns.Add("SheetNumber", "Sheet Number");
            Columns.Add("SheetTitle", "Sheet Title");
            Columns.Add("SheetName", "Sheet Name");
            Columns.Add("SheetDescription", "Sheet Description");
            var componentColumn = new DataGridViewComboBoxColumn { Name = "ComponentName", HeaderText = "Component" };
            componentColumn.Items.Add("Unknown");
            componentColumn.Items.AddRange(components.Select(c => (object)c.ComponentName).ToArray());
            Columns.Add(componentColumn);
        }

        internal void Load(List<SSOManifestXMLData.ForeignSheetXMLData> foreignSheets)
        {
            Rows.Clear();
            foreach (var sheet in foreignSheets)
            {
                int i = Rows.Add(sheet.FilePath, sheet.SheetNumber, sheet.SheetTitle, sheet.SheetName, sheet.SheetDescription,
                    Columns["ComponentName"] is DataGridViewComboBoxColumn c && c.Items.Contains(sheet.ComponentName ?? "") ? sheet.ComponentName : "Unknown");
                Rows[i].Tag = sheet;
            }
        }

        /// <summary>Writes the rows' values back into their foreign sheets (the component's id with its name).</summary>
        internal void Store()
        {
            EndEdit();
            foreach (DataGridViewRow row in Rows)
            {
                var sheet = (SSOManifestXMLData.ForeignSheetXMLData)row.Tag;
                sheet.SheetNumber = (string)row.Cells["SheetNumber"].Value ?? "";
                sheet.SheetTitle = (string)row.Cells["SheetTitle"].Value ?? "";
                sheet.SheetName = (string)row.Cells["SheetName"].Value ?? "";
                sheet.SheetDescription = (string)row.Cells["SheetDescription"].Value ?? "";
                sheet.ComponentName = (string)row.Cells["ComponentName"].Value ?? "Unknown";
                var component = components.FirstOrDefault(c => c.ComponentName == sheet.ComponentName);
                sheet.ComponentRefId = component != null ? component.ReferrenceId : "99";
            }
        }
    }
}
