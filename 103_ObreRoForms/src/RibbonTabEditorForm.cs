/*
 * Loads ribbon data from an XML file into one RibbonTabData object that feeds the tab grid.
 * Selecting a tab rebinds the panel grid to that tab's panel list. Double-click or Edit opens
 * SubPanelForm on the current panel. Add appends to the root object's list. OK writes the object
 * back to the same file, and Cancel only closes.
 */
using PELTELIN.CADD.Common;
using TalleRio.Data_Classes;
using TalleRio.Data_Loaders;
using System.IO;
using System.Reflection;

namespace ObreRo.Forms
{
    public partial class RibbonTabEditorForm : Form
    {
        /// <summary>
        /// The trailing backslash is needed because load and save both append the file name by
        /// plain concatenation.
        /// </summary>
        private static readonly string XMLDirectory = PELTELIN2027C3DEnvironment.LocalDirectoryReg + @"\APPS\TalleRio\";
        /// <summary>
        /// Shared by Load, Add and OK; it stays null until the Load event has run.
        /// </summary>
        private RibbonTabData _ribbonTabXmlData;

        public RibbonTabEditorForm()
        {
            InitializeComponent();
        }

        private void RibbonTabEditorForm_Load(object sender, EventArgs e)
        {
            _ribbonTabXmlData = ElviRioXMLLoader
                .DeserializeElviRioXMLFile(XMLDirectory + "ElviRio.xml", FileAccess.ReadWrite);

            BindDataSources();

            // Display RibbonTabEditor Version
            Text = "PELTELIN Ribbon Tab Editor (v" + Assembly.GetExecutingAssembly().GetName().Version?.ToString() + ")";
        }

        private void BindDataSources()
        {
            // A single non-list object bound to a BindingSource is wrapped as a one-item list, so
            // the tab grid shows one row.
            bindingSourceRibbonTabData.DataSource = _ribbonTabXmlData;
        }

        /// <summary>
        /// Serves both the double-click handler and the Edit button, which passes the panel grid as
        /// sender.
        /// </summary>
        private static void EditRibbonPanel(object sender)
        {
            DataGridView dataGridView = (DataGridView)sender;

            // Check if row is selected
            if (dataGridView.CurrentRow == null)
            {
                return;
            }

            if (dataGridView.CurrentRow.DataBoundItem == null)
            {
                return;
            }

            // Create the RibbonPanel
            RibbonPanelSourceData ribbonPanel = (RibbonPanelSourceData)dataGridView.CurrentRow.DataBoundItem;

            // Edit the Data Form
            SubPanelForm subPanelForm = new SubPanelForm(ribbonPanel);
            // The dialog result is not checked.
            subPanelForm.ShowDialog();
        }

        private void dataGridViewTabs_SelectionChanged(object sender, EventArgs e)
        {
            DataGridView dataGridView = (DataGridView)sender;

            // MultiSelect is off, so index 0 is the only selected row. An empty selection leaves
            // the panel grid as it was.
            if (dataGridView.SelectedRows.Count == 0)
            {
                return;
            }

            if (dataGridView.SelectedRows[0].DataBoundItem == null)
            {
                return;
            }

            // Get the selected RibbonTabSourceData
            RibbonTabData ribbonTabData = (RibbonTabData)dataGridView.SelectedRows[0].DataBoundItem;

            bindingSourceRibbonPanelSourceData.DataSource = ribbonTabData.RibbonPanelData.RibbonPanelSourceDataList;
        }

        private void dataGridViewPanels_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            EditRibbonPanel(sender);
        }

        private void btnEdit_Click(object sender, EventArgs e)
        {
            EditRibbonPanel(dataGridViewPanels);
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            // Create a new ribbon panel for data form
            RibbonPanelSourceData ribbonPanel = new RibbonPanelSourceData();

            // Show data form
            SubPanelForm subPanelForm = new SubPanelForm(ribbonPanel);
            DialogResult dialogResult = subPanelForm.ShowDialog();

            if (dialogResult == DialogResult.OK)
            {
                // The new panel is added only after OK; a cancelled dialog drops it.
                _ribbonTabXmlData.RibbonPanelData.RibbonPanelSourceDataList.Add(ribbonPanel);

                // Update binding source
                bindingSourceRibbonPanelSourceData.DataSource = null;
                // Setting null first makes this a real change of source, so the grid rebinds and
                // shows the added row.
                bindingSourceRibbonPanelSourceData.DataSource = _ribbonTabXmlData.RibbonPanelData.RibbonPanelSourceDataList;
            }
        }

        /// <summary>
        /// If serialization throws, Close is never reached and the form stays open.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Serialize the ElviRioXMlFile
            ElviRioXMLLoader.SerializeElviRioXMLFile(_ribbonTabXmlData, XMLDirectory + "ElviRio.xml");

            // Close the form
            Close();
        }
        
        /// <summary>
        /// Closes without serializing, so the file keeps its previous contents.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
