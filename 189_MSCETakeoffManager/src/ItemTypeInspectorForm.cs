/*
 * Shows a read-only grid of the quantity data returned by
 * QuantityTakeoffManager.GetElementQuantityData, one row an element, with a count beneath. The
 * constructor builds the fixed columns. Each Inspect click fetches the list afresh, including
 * references only when the check box is ticked. It then clears the grid and refills it in the same
 * column order.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using PELTELIN.CADD.Bentley.Connect;

namespace MSCETakeoffManager
{
    /// <summary>
    /// The item type inspector: Inspect lists each item-type instance of the active model (and of its references when
    /// asked) with its pay item number and the attributes the takeoff reads, one row an instance.
    /// </summary>
    public class ItemTypeInspectorForm : Form
    {
        private readonly CheckBox checkBoxIncludeReferences = new CheckBox { Text = "Include references", Left = 10, Top = 10, Width = 160 };
        private readonly Button buttonInspect = new Button { Text = "Inspect", Left = 180, Top = 8, Width = 90 };
        private readonly Button buttonClose = new Button { Text = "Close", Left = 610, Top = 8, Width = 90, DialogResult = DialogResult.Cancel };
        private readonly DataGridView dataGridViewItemTypes = new DataGridView { Left = 10, Top = 40, Width = 690, Height = 300, ReadOnly = true, AllowUserToAddRows = false };
        private readonly Label labelCount = new Label { Left = 10, Top = 348, Width = 690 };

        public ItemTypeInspectorForm()
        {
            Text = "Item Type Inspector";
            ClientSize = new Size(710, 372);
            CancelButton = buttonClose;
            Controls.AddRange(new Control[] { checkBoxIncludeReferences, buttonInspect, buttonClose, dataGridViewItemTypes, labelCount });
            // Column names are the headers with spaces removed, so "Element ID" becomes
            // "ElementID", while the headers keep their spaces.
            foreach (string column in new[] { "Element ID", "Pay Item", "Width", "Thickness", "Construction Phase", "Location Description", "Design Notes" })
            {
                dataGridViewItemTypes.Columns.Add(column.Replace(" ", ""), column);
            }
            buttonInspect.Click += buttonInspect_Click;
        }

        private void buttonInspect_Click(object sender, EventArgs e)
        {
            // The list is fetched before the grid is cleared, so a fetch that throws leaves the
            // previous rows in place.
            List<ElementQuantityData> elementQuantityDataList = QuantityTakeoffManager.GetElementQuantityData(checkBoxIncludeReferences.Checked);
            dataGridViewItemTypes.Rows.Clear();
            foreach (ElementQuantityData elementQuantityData in elementQuantityDataList)
            {
                // An element with pay items "A" and "B" shows "A, B"; one with none shows an empty
                // cell.
                string payItems = string.Join(", ", elementQuantityData.PayItemDataList.ConvertAll(p => p.PayItemNumber));
                dataGridViewItemTypes.Rows.Add(elementQuantityData.Element.ElementId.ToString(), payItems, elementQuantityData.Width,
                    elementQuantityData.Thickness, elementQuantityData.ConstructionPhase, elementQuantityData.LocationDescription, elementQuantityData.DesignNotes);
            }
            // The count is the list's length, which equals the number of rows just added.
            labelCount.Text = "Item type instances: " + elementQuantityDataList.Count;
        }
    }
}
