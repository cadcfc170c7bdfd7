/*
 * Runs the full quantity pipeline on the model's elements and lists the results, one row a pay
 * item of an element. Extract clears the grid and fetches the element list, including references
 * only when ticked. It then passes that same list through four steps in a fixed order: load pay
 * item data, load geometric data, apply compute method overrides and compute quantities. The steps
 * return nothing, so the grid is filled afterwards from what they left on the list's entries.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using PELTELIN.CADD.Bentley.Connect;

namespace MSCETakeoffManager
{
    /// <summary>
    /// The quantity data extractor: Extract takes every pay-item element of the active model (and of its references when
    /// asked), reads its pay items from the catalog, measures it, applies its compute-method overrides and computes its
    /// quantities, one row a pay item of an element. A pay item whose quantity cannot be computed is reported.
    /// </summary>
    public class QuantityDataExtractorForm : Form
    {
        private readonly CheckBox checkBoxIncludeReferences = new CheckBox { Text = "Include references", Left = 10, Top = 10, Width = 160 };
        private readonly Button buttonExtract = new Button { Text = "Extract", Left = 180, Top = 8, Width = 90 };
        private readonly Button buttonClose = new Button { Text = "Close", Left = 610, Top = 8, Width = 90, DialogResult = DialogResult.Cancel };
        private readonly DataGridView dataGridViewQuantities = new DataGridView { Left = 10, Top = 40, Width = 690, Height = 300, ReadOnly = true, AllowUserToAddRows = false };

        public QuantityDataExtractorForm()
        {
            Text = "Quantity Data Extractor";
            ClientSize = new Size(710, 350);
            CancelButton = buttonClose;
            Controls.AddRange(new Control[] { checkBoxIncludeReferences, buttonExtract, buttonClose, dataGridViewQuantities });
            foreach (string column in new[] { "Element ID", "Pay Item", "Description", "Length", "Area", "Quantity", "Unit" })
            {
                dataGridViewQuantities.Columns.Add(column.Replace(" ", ""), column);
            }
            buttonExtract.Click += buttonExtract_Click;
        }

        private void buttonExtract_Click(object sender, EventArgs e)
        {
            dataGridViewQuantities.Rows.Clear();
            List<ElementQuantityData> elementQuantityDataList = QuantityTakeoffManager.GetElementQuantityData(checkBoxIncludeReferences.Checked);
            try
            {
                // The steps run in the same order as in QuantityTakeoffManagerForm, and the grid
                // is only filled once all four have finished.
                PayItemXmlDataLoader.LoadPayItemData(elementQuantityDataList);
                QuantityTakeoffManager.LoadElementGeometricData(elementQuantityDataList);
                QuantityTakeoffManager.ApplyComputeMethodOverrides(elementQuantityDataList);
                QuantityTakeoffManager.ComputePayItemQuantities(elementQuantityDataList);
            }
            catch (Exception ex)
            {
                // If any step throws, the return leaves the grid empty, since it was cleared
                // before the steps ran.
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            foreach (ElementQuantityData elementQuantityData in elementQuantityDataList)
            {
                foreach (PayItemData payItemData in elementQuantityData.PayItemDataList)
                {
                    // Length and area belong to the element and repeat on each of its pay-item
                    // rows. "0.##" with the invariant culture shows at most two decimals with a
                    // dot, so 2.456 shows as "2.46" and 3 as "3".
                    dataGridViewQuantities.Rows.Add(elementQuantityData.Element.ElementId.ToString(), payItemData.PayItemNumber, payItemData.Description,
                        elementQuantityData.Length.ToString("0.##", CultureInfo.InvariantCulture), elementQuantityData.AreaPlanar.ToString("0.##", CultureInfo.InvariantCulture),
                        payItemData.ComputedQuantity.ToString("0.##", CultureInfo.InvariantCulture), payItemData.ComputeMethodData.UnitOfMeasure);
                }
            }
        }
    }
}
