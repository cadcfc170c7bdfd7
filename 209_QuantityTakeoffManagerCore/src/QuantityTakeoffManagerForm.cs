/*
 * Collects the takeoff inputs (alignment name, XRef flag, pay-item file path) and, on Compute,
 * passes them to QuantityTakeoffManager.ComputeQuantityTakeoff, which fills a new
 * QuantityTakeoffData that the form flattens into grid rows. After each run it also lists the
 * manager's static messages. The path in the text box is read at click time by Compute, the By
 * Sheet dialog and the Reports palettes. The alignment list is filled once in the constructor and
 * can be refilled later by calling InitializeAlignmentsComboBox.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Civil.DatabaseServices;
using GalviVio.Data_Classes;
using Label = System.Windows.Forms.Label;
using PaletteSet = Autodesk.AutoCAD.Windows.PaletteSet;

namespace QuantityTakeoffManagerCore
{
    /// <summary>
    /// The takeoff window: the baseline alignment ("All" or one of the drawing's), whether attached drawings count,
    /// the pay-item file, and Compute, which runs the takeoff and lists one row per pay item of each element with
    /// the takeoff's messages below.
    /// </summary>
    public class QuantityTakeoffManagerForm : Form
    {
        /// <summary>
        /// DropDownList lets the user pick only listed items, and every item added is a string, so
        /// the (string) cast in buttonCompute_Click holds.
        /// </summary>
        private readonly ComboBox comboBoxAlignments = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Left = 110, Top = 10, Width = 260 };
        private readonly CheckBox checkBoxIncludeXrefs = new CheckBox { Text = "Include XRefs", Left = 380, Top = 10, Width = 120 };
        private readonly TextBox textBoxPayItemFile = new TextBox { Left = 110, Top = 40, Width = 390 };
        private readonly Button buttonCompute = new Button { Text = "Compute", Left = 510, Top = 38, Width = 90 };
        private readonly Button buttonQuantitiesBySheet = new Button { Text = "By Sheet...", Left = 510, Top = 8, Width = 90 };
        private readonly Button buttonPalettes = new Button { Text = "Reports...", Left = 610, Top = 8, Width = 90 };
        /// <summary>
        /// Stays null until the first Reports click and is reused after that, so its palettes keep
        /// the pay-item path from that first click.
        /// </summary>
        private PaletteSet takeoffPaletteSet;
        private readonly DataGridView dataGridViewQuantities = new DataGridView { Left = 10, Top = 70, Width = 590, Height = 240, ReadOnly = true, AllowUserToAddRows = false };
        private readonly ListBox listBoxMessages = new ListBox { Left = 10, Top = 320, Width = 590, Height = 90 };

        public QuantityTakeoffManagerForm()
        {
            Text = "Quantity Takeoff Manager";
            ClientSize = new Size(710, 420);
            Controls.Add(new Label { Text = "Alignment:", Left = 10, Top = 13, Width = 95 });
            Controls.Add(new Label { Text = "Pay item file:", Left = 10, Top = 43, Width = 95 });
            Controls.AddRange(new Control[] { comboBoxAlignments, checkBoxIncludeXrefs, textBoxPayItemFile, buttonCompute, buttonQuantitiesBySheet, buttonPalettes, dataGridViewQuantities, listBoxMessages });
            // Each column's name is its header without spaces ("Start Station" becomes
            // "StartStation"). Rows.Add in buttonCompute_Click passes its values by position in
            // this order, so a change to this list must be matched there.
            foreach (var column in new[] { "Handle", "Alignment", "Pay Item", "Description", "Quantity", "Unit", "Start Station", "End Station" })
            {
                dataGridViewQuantities.Columns.Add(column.Replace(" ", ""), column);
            }
            textBoxPayItemFile.Text = QuantityTakeoffManager.DefaultAecMergeFilePath;
            buttonCompute.Click += buttonCompute_Click;
            buttonQuantitiesBySheet.Click += buttonQuantitiesBySheet_Click;
            buttonPalettes.Click += buttonPalettes_Click;
            // With no active drawing, the list holds only "All".
            InitializeAlignmentsComboBox();
        }

        /// <summary>
        /// Lists "All" and the active drawing's alignments by name; the choice is kept where that name is still there.
        /// </summary>
        public void InitializeAlignmentsComboBox()
        {
            // The selected name is saved before Clear, because Clear drops the selection.
            string selected = comboBoxAlignments.SelectedItem as string;
            comboBoxAlignments.Items.Clear();
            comboBoxAlignments.Items.Add("All");
            if (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument != null)
            {
                foreach (Alignment alignment in GalviVio.Utilities.GetAlignments())
                {
                    comboBoxAlignments.Items.Add(alignment.Name);
                }
            }
            // Example: if "CL-Main" was selected and the refill puts it at index 3, it is selected
            // again. If it is gone or nothing was selected, index 0 ("All") is used. With
            // duplicate names, IndexOf returns the first match.
            int index = selected == null ? -1 : comboBoxAlignments.Items.IndexOf(selected);
            comboBoxAlignments.SelectedIndex = index >= 0 ? index : 0;
        }

        /// <summary>
        /// The takeoff by sheet (062's QuantitiesBySheetForm, which nothing else opens) on the pay-item file given here.
        /// </summary>
        private void buttonQuantitiesBySheet_Click(object sender, EventArgs e)
        {
            // The using block disposes the dialog once ShowModalDialog returns.
            using (var form = new GalviVio.Forms.QuantitiesBySheetForm(textBoxPayItemFile.Text))
            {
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(form);
            }
        }

        /// <summary>
        /// 062's takeoff palettes (nothing else creates them) in one palette set on the pay-item file given here, their
        /// alignment lists filled from the active drawing; the set is made once and shown again.
        /// </summary>
        private void buttonPalettes_Click(object sender, EventArgs e)
        {
            // Later edits to the path box do not reach palettes that already exist, because they
            // are built only here.
            if (takeoffPaletteSet == null)
            {
                var quantityReportsPalette = new GalviVio.QuantityReportsPalette(textBoxPayItemFile.Text);
                quantityReportsPalette.LoadAlignmentComboBoxes();
                // The fixed GUID gives the palette set the same identity every time it is created.
                takeoffPaletteSet = new PaletteSet("Quantity Takeoff", new Guid("5C4F0A4E-6B1D-4C3E-9C52-2F9E5D0B7A61"));
                takeoffPaletteSet.Add("Quantity Reports", quantityReportsPalette);
                var summaryTablesPalette = new GalviVio.SummaryTablesPalette(textBoxPayItemFile.Text);
                summaryTablesPalette.LoadAlignmentComboBoxes();
                takeoffPaletteSet.Add("Summary Tables", summaryTablesPalette);
            }
            // Setting Visible again brings the set back after the user has closed it.
            takeoffPaletteSet.Visible = true;
        }

        private void buttonCompute_Click(object sender, EventArgs e)
        {
            // A new data object on each click keeps results from accumulating across runs.
            var quantityTakeoffData = new QuantityTakeoffData();
            QuantityTakeoffManager.ComputeQuantityTakeoff((string)comboBoxAlignments.SelectedItem, checkBoxIncludeXrefs.Checked,
                quantityTakeoffData, textBoxPayItemFile.Text);

            // Old rows are cleared before the refill.
            dataGridViewQuantities.Rows.Clear();
            foreach (QuantityTakeoffObjectData element in quantityTakeoffData.QuantityTakeoffObjectsList)
            {
                foreach (PayItemData payItem in element.PayItemDataList)
                {
                    // Each pay item gets its own row and repeats its element's handle, alignment
                    // and stations. An element with an empty PayItemDataList adds no row.
                    dataGridViewQuantities.Rows.Add(element.ObjectHandle, element.EntityManagerData.AlignmentName, payItem.PayItemId.Trim(),
                        payItem.Description, payItem.ComputedQuantity, payItem.ComputeMethodData.UnitOfMeasure,
                        GalviVio.Utilities.ConvertDoubleToStationFormat(element.StartStation), GalviVio.Utilities.ConvertDoubleToStationFormat(element.EndStation));
                }
            }

            listBoxMessages.Items.Clear();
            foreach (EventViewerData message in QuantityTakeoffManager.EventViewerMessageList)
            {
                listBoxMessages.Items.Add(message.MessageType + ": " + message.Message);
            }
            // The log notice is added after all messages, so it is always the last line.
            if (QuantityTakeoffManager.ErrorsFound)
            {
                listBoxMessages.Items.Add("Errors were found; see " + QuantityTakeoffManager.LogFilePath);
            }
        }
    }
}
