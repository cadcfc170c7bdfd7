/*
 * Edits one ribbon panel: its title, its description and three button lists, each shown in its own
 * grid. On Load the form points four binding sources at live data: the panel object itself, the
 * button list held directly on it, the list on its RibbonFlowPanelData and the list on its
 * RibbonRowPanelData. Double-clicking a grid, or pressing that grid's Edit button, opens a
 * ButtonForm on the selected row's ButtonData. Add builds a new ButtonData with preset orientation
 * and size and appends it only when that dialog returns OK. After an Edit, or an Add that returns
 * OK, the affected binding source is set to null and back to the same list so its grid redraws the
 * current contents.
 */
using System;
using System.Windows.Forms;
using ElviRio.Data_Classes;

namespace AlveVia.Forms
{
    public partial class SubPanelForm : Form
    {
        /// <summary>
        /// Panel being edited; the grids bind straight to its lists, so Add changes this object's
        /// lists themselves.
        /// </summary>
        private readonly RibbonPanelSourceData _ribbonPanelSourceData;

        public SubPanelForm(RibbonPanelSourceData ribbonPanelSourceData)
        {
            _ribbonPanelSourceData = ribbonPanelSourceData;
            InitializeComponent();
        }

        private void SubPanelForm_Load(object sender, EventArgs e)
        {
            BindDataSources();
        }

        /// <summary>
        /// Runs from Load, after InitializeComponent, and replaces the designer's type-only data
        /// sources with the live objects. The panel source feeds the Title and Description text
        /// boxes.
        /// </summary>
        private void BindDataSources()
        {
            bindingSourceRibbonPanelSourceData.DataSource = _ribbonPanelSourceData;
            bindingSourceSubPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonButtonDataList;
            bindingSourceMainPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonFlowPanelData.RibbonButtonDataList;
            bindingSourceSlideOutPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonRowPanelData.RibbonButtonDataList;
        }

        /// <summary>
        /// Shared by all three grids. The grid's Name goes to ButtonForm as the button type, so
        /// renaming a grid changes that value; the Add handlers pass the same names as literals.
        /// Nothing happens when no row is current, and the dialog result is not checked.
        /// </summary>
        private void EditRibbonButton(object sender)
        {
            var dataGridView = (DataGridView)sender;
            if (dataGridView.CurrentRow == null || dataGridView.CurrentRow.DataBoundItem == null) return;
            string buttonType = dataGridView.Name;
            ButtonData buttonData = (ButtonData)dataGridView.CurrentRow.DataBoundItem;
            ButtonForm buttonForm = new ButtonForm(buttonType, buttonData);

            buttonForm.ShowDialog();
        }

        private void dataGridViewPanelButtons_DoubleClick(object sender, EventArgs e)
        {
            EditRibbonButton(sender);
        }

        private void dataGridViewMainPanelButtons_DoubleClick(object sender, EventArgs e)
        {
            EditRibbonButton(sender);
        }

        private void dataGridViewSlideOutPanelButtons_DoubleClick(object sender, EventArgs e)
        {
            EditRibbonButton(sender);
        }

        private void btnEditRibbonButton_Click(object sender, EventArgs e)
        {
            EditRibbonButton(dataGridViewPanelButtons);
            // Clearing and then reassigning the same list makes the binding source re-read it, so
            // the grid shows values changed in the dialog.
            bindingSourceSubPanelButtonData.DataSource = null;
            bindingSourceSubPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonButtonDataList;
            dataGridViewPanelButtons.Refresh();
        }

        private void btnEditPanelButton_Click(object sender, EventArgs e)
        {
            EditRibbonButton(dataGridViewMainPanelButtons);
            bindingSourceMainPanelButtonData.DataSource = null;
            bindingSourceMainPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonFlowPanelData.RibbonButtonDataList;
            dataGridViewMainPanelButtons.Refresh();
        }

        private void btnEditSlideOutButton_Click(object sender, EventArgs e)
        {
            EditRibbonButton(dataGridViewSlideOutPanelButtons);
            bindingSourceSlideOutPanelButtonData.DataSource = null;
            bindingSourceSlideOutPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonRowPanelData.RibbonButtonDataList;
            dataGridViewSlideOutPanelButtons.Refresh();
        }

        private void btnAddRibbonButton_Click(object sender, EventArgs e)
        {
            // Top-grid buttons default to vertical and large; the other two Add handlers use
            // horizontal and standard.
            ButtonData buttonData = new ButtonData() { Orientation = "Vertical", Size = "Large" };
            ButtonForm buttonForm = new ButtonForm("dataGridViewPanelButtons", buttonData);

            // When the dialog is cancelled, the new ButtonData is dropped and no list changes.
            if (buttonForm.ShowDialog() == DialogResult.OK)
            {
                _ribbonPanelSourceData.RibbonButtonDataList.Add(buttonData);
                bindingSourceSubPanelButtonData.DataSource = null;
                bindingSourceSubPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonButtonDataList;
                dataGridViewPanelButtons.Refresh();
            }
        }

        private void btnAddPanelButton_Click(object sender, EventArgs e)
        {
            ButtonData buttonData = new ButtonData() { Orientation = "Horizontal", Size = "Standard" };
            ButtonForm buttonForm = new ButtonForm("dataGridViewMainPanelButtons", buttonData);

            if (buttonForm.ShowDialog() == DialogResult.OK)
            {
                _ribbonPanelSourceData.RibbonFlowPanelData.RibbonButtonDataList.Add(buttonData);
                bindingSourceMainPanelButtonData.DataSource = null;
                bindingSourceMainPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonFlowPanelData.RibbonButtonDataList;
                dataGridViewMainPanelButtons.Refresh();
            }
        }

        private void btnAddSlideOutButton_Click(object sender, EventArgs e)
        {
            ButtonData buttonData = new ButtonData() { Orientation = "Horizontal", Size = "Standard" };
            ButtonForm buttonForm = new ButtonForm("dataGridViewSlideOutPanelButtons", buttonData);

            if (buttonForm.ShowDialog() == DialogResult.OK)
            {
                _ribbonPanelSourceData.RibbonRowPanelData.RibbonButtonDataList.Add(buttonData);
                bindingSourceSlideOutPanelButtonData.DataSource = null;
                bindingSourceSlideOutPanelButtonData.DataSource = _ribbonPanelSourceData.RibbonRowPanelData.RibbonButtonDataList;
                dataGridViewSlideOutPanelButtons.Refresh();
            }
        }

        /// <summary>
        /// Only closes the form. Edits already live in the bound panel object, and no DialogResult
        /// is set here.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
