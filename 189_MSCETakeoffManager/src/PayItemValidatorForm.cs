/*
 * Checks each pay item number found on the model's elements through
 * PayItemXmlDataLoader.PayItemExist and lists the results, one row a pay item. Each Validate click
 * clears the grid and walks the elements returned by
 * QuantityTakeoffManager.GetElementQuantityData, including references only when ticked. For each
 * pay item it adds a Valid or Not found row and counts the misses, then shows the count.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using PELTELIN.CADD.Bentley.Connect;

namespace MSCETakeoffManager
{
    /// <summary>
    /// The pay item validator: Validate checks the pay item number of each pay-item element of the active model (and of
    /// its references when asked) against the catalog and the project's own pay items, one row a pay item, and counts
    /// those found in neither.
    /// </summary>
    public class PayItemValidatorForm : Form
    {
        private readonly CheckBox checkBoxIncludeReferences = new CheckBox { Text = "Include references", Left = 10, Top = 10, Width = 160 };
        private readonly Button buttonValidate = new Button { Text = "Validate", Left = 180, Top = 8, Width = 90 };
        private readonly Button buttonClose = new Button { Text = "Close", Left = 410, Top = 8, Width = 90, DialogResult = DialogResult.Cancel };
        private readonly DataGridView dataGridViewPayItems = new DataGridView { Left = 10, Top = 40, Width = 490, Height = 260, ReadOnly = true, AllowUserToAddRows = false };
        private readonly Label labelInvalid = new Label { Left = 10, Top = 308, Width = 490 };

        public PayItemValidatorForm()
        {
            Text = "Pay Item Validator";
            ClientSize = new Size(510, 332);
            CancelButton = buttonClose;
            Controls.AddRange(new Control[] { checkBoxIncludeReferences, buttonValidate, buttonClose, dataGridViewPayItems, labelInvalid });
            foreach (string column in new[] { "Element ID", "Pay Item", "Status" })
            {
                dataGridViewPayItems.Columns.Add(column.Replace(" ", ""), column);
            }
            buttonValidate.Click += buttonValidate_Click;
        }

        private void buttonValidate_Click(object sender, EventArgs e)
        {
            // Clearing comes first, so rows from an earlier run never mix with a new one.
            dataGridViewPayItems.Rows.Clear();
            int invalid = 0;
            try
            {
                // An element with no pay items adds no row; one with three adds three, each under
                // the same element id.
                foreach (ElementQuantityData elementQuantityData in QuantityTakeoffManager.GetElementQuantityData(checkBoxIncludeReferences.Checked))
                {
                    foreach (PayItemData payItemData in elementQuantityData.PayItemDataList)
                    {
                        bool exists = PayItemXmlDataLoader.PayItemExist(payItemData.PayItemNumber);
                        if (!exists)
                            invalid++;
                        dataGridViewPayItems.Rows.Add(elementQuantityData.Element.ElementId.ToString(), payItemData.PayItemNumber, exists ? "Valid" : "Not found");
                    }
                }
            }
            catch (Exception ex)
            {
                // On an error the rows added so far stay, and the return skips the count, so the
                // label keeps its previous text.
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // For example, two unknown numbers among five rows give "Pay items not found: 2".
            labelInvalid.Text = "Pay items not found: " + invalid;
        }
    }
}
