using System;
using System.Linq;
using System.Windows.Forms;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET.InteropServices;
using CellSplatterData;

namespace CellSplatter
{
    /// <summary>
    /// The Cell Splatter window: the cell library and cell, how many cells, scale and random angle/scale. Its buttons
    /// hand the settings to the two tools through cellSplatterFormData and cellData and install them: cells scattered
    /// inside a fence made from a picked closed element, or one cell at each data point.
    /// </summary>
    public partial class CellSplatterForm : Bentley.MstnPlatformNET.WinForms.Adapter
    {
        public CellSplatterFormData cellSplatterFormData = new CellSplatterFormData();
        public CellData cellData = new CellData();

        public CellSplatterForm()
        {
            InitializeComponent();
        }

        private void buttonBrowse_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = "Cell libraries (*.cel)|*.cel";
                dialog.Title = "Cell library";
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    LoadCellLibrary(dialog.FileName);
            }
        }

        /// <summary>Lists the library's cells (its models that can be placed as cells).</summary>
        private void LoadCellLibrary(string cellLibraryPath)
        {
            textBoxCellLibrary.Text = cellLibraryPath;
            comboBoxCell.Items.Clear();
            DesignFile library = Utilities.ComApp.OpenDesignFileForProgram(cellLibraryPath, true);
            if (library == null)
            {
                MessageBox.Show("Cannot read the cell library " + cellLibraryPath, "Cell Splatter");
                return;
            }
            foreach (ModelReference model in library.Models)
                if (model.CanBePlacedAsCell)
                    comboBoxCell.Items.Add(new CellData(model.Name, model.Description, cellLibraryPath));
            library.Close();
            comboBoxCell.DisplayMember = "CellName";
            if (comboBoxCell.Items.Count > 0)
                comboBoxCell.SelectedIndex = 0;
        }

        /// <summary>Takes the window's settings into cellSplatterFormData and cellData; false when no cell is chosen.</summary>
        private bool ReadSettings()
        {
            CellData cell = comboBoxCell.SelectedItem as CellData;
            if (cell == null)
            {
                MessageBox.Show("Choose a cell library and a cell", "Cell Splatter");
                return false;
            }
            cellData = cell;
            cellSplatterFormData = new CellSplatterFormData
            {
                CellName = cell.CellName,
                Quanity = (int)numericUpDownQuantity.Value,
                RandomAngle = checkBoxRandomAngle.Checked,
                RandomScale = checkBoxRandomScale.Checked,
                Scale = (int)numericUpDownScale.Value,
                MaximumScale = (int)numericUpDownMaximumScale.Value,
            };
            return true;
        }

        private void buttonFence_Click(object sender, EventArgs e)
        {
            if (ReadSettings())
                FenceByElementTool.InstallNewInstance();
        }

        private void buttonPlace_Click(object sender, EventArgs e)
        {
            if (ReadSettings())
                PlaceCellTool.InstallNewInstance();
        }
    }
}
