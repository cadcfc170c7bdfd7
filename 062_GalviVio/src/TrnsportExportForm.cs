/*
 * Builds the export dialog in code, with no designer: the constructor lays out fixed controls and
 * wires Browse and Create. Browse only fills the path box from a save dialog. Create turns the
 * takeoff data held since construction into lines through GetTrnsportLines and writes them in one
 * call. It closes with OK only when that succeeds.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;

using GalviVio.Data_Classes;
using PELTELIN.CADD.Reports;

namespace GalviVio
{
    /// <summary>
    /// Create Trnsport File (from the takeoff report window): the takeoff's pay items with their total quantities, for
    /// the estimating system, written as a comma-separated file, one line a pay item (id, quantity at the unit's
    /// decimal places, unit, description) in pay-item order.
    /// </summary>
    public class TrnsportExportForm : Form
    {
        private readonly QuantityTakeoffData _quantityTakeoffData;

        private readonly Label labelOutputFile = new Label { Text = "Trnsport file:", Left = 10, Top = 15, Width = 80 };
        private readonly TextBox textBoxOutputFile = new TextBox { Left = 95, Top = 12, Width = 300 };
        private readonly Button buttonBrowse = new Button { Text = "Browse...", Left = 400, Top = 10, Width = 75 };
        private readonly Button buttonCreate = new Button { Text = "Create", Left = 320, Top = 45, Width = 75 };
        /// <summary>
        /// A button with a DialogResult closes the modal dialog with Cancel without needing a Click
        /// handler.
        /// </summary>
        private readonly Button buttonCancel = new Button { Text = "Cancel", Left = 400, Top = 45, Width = 75, DialogResult = DialogResult.Cancel };
        private readonly SaveFileDialog saveFileDialogOutput = new SaveFileDialog { Filter = "Trnsport files (*.csv)|*.csv|All files (*.*)|*.*", DefaultExt = "csv" };

        public TrnsportExportForm(QuantityTakeoffData quantityTakeoffDataIn)
        {
            _quantityTakeoffData = quantityTakeoffDataIn;
            Text = "Create Trnsport File";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new System.Drawing.Size(485, 80);
            Controls.AddRange(new Control[] { labelOutputFile, textBoxOutputFile, buttonBrowse, buttonCreate, buttonCancel });
            AcceptButton = buttonCreate;
            CancelButton = buttonCancel;
            buttonBrowse.Click += buttonBrowse_Click;
            buttonCreate.Click += buttonCreate_Click;
        }

        /// <summary>The lines of the file: each pay item of the takeoff once, its quantities summed over the elements.</summary>
        internal static List<string> GetTrnsportLines(QuantityTakeoffData quantityTakeoffData)
        {
            // Flattens every element's pay items and groups them by trimmed id, so ids that differ
            // only in surrounding spaces merge. An empty takeoff yields no lines and thus an empty
            // file. Ordering uses the default string comparer, which is culture-sensitive.
            return quantityTakeoffData.QuantityTakeoffObjectsList
                .SelectMany(o => o.PayItemDataList)
                .GroupBy(p => p.PayItemId.Trim())
                .OrderBy(g => g.Key)
                .Select(g =>
                {
                    // The unit and description come from the group's first entry only.
                    string unit = g.First().ComputeMethodData.UnitOfMeasure;
                    // Sums before rounding: two entries of 1.004 at two places give 2.01, while
                    // rounding each first would give 2.00.
                    double quantity = Math.Round(g.Sum(p => p.ComputedQuantity), ExcelUtilities.GetNumDecimalPlaces(unit));
                    // Invariant culture keeps the decimal point a period, so it cannot clash with
                    // the comma separator, and trailing zeros are dropped (2.50 is written 2.5).
                    // Only the description is quoted, with inner quotes doubled.
                    return string.Join(",", g.Key, quantity.ToString(CultureInfo.InvariantCulture), unit, "\"" + g.First().Description.Replace("\"", "\"\"") + "\"");
                })
                .ToList();
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            // Seeds the save dialog with the current text so Browse starts from the typed path.
            saveFileDialogOutput.FileName = textBoxOutputFile.Text;
            if (saveFileDialogOutput.ShowDialog(this) == DialogResult.OK)
            {
                textBoxOutputFile.Text = saveFileDialogOutput.FileName;
            }
        }

        private void buttonCreate_Click(object sender, EventArgs e)
        {
            // A whitespace-only path is refused here, but the write below uses the untrimmed text.
            if (textBoxOutputFile.Text.Trim() == "")
            {
                MessageBox.Show("Please select the Trnsport file to create.", "Create Trnsport File", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // Any exception, whether from building the lines or from writing them, is shown. The
            // dialog then stays open so the path can be changed.
            try
            {
                // Replaces any existing file at the path. Only a path chosen through Browse gets
                // the save dialog's overwrite prompt.
                File.WriteAllLines(textBoxOutputFile.Text, GetTrnsportLines(_quantityTakeoffData));
                MessageBox.Show("Trnsport File Successfully Created!\n\nOutput Location: " + textBoxOutputFile.Text, "Create Trnsport File",
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
                DialogResult = DialogResult.OK;
                Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to Create Trnsport File!\n\nMessage: " + ex.Message, "Create Trnsport File", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
