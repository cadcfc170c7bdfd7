/*
 * Holds one alignment choice and one loaded borehole file, then labels that alignment's section
 * views with them. The constructor fills the alignment list. Browse deserializes the chosen XML
 * into boreHolesXMLData and enables Label only once a file has loaded and an alignment is
 * selected. Label reads that field and the selected alignment name, between saving and restoring
 * the zoom extent.
 */
using System;
using System.Windows.Forms;
using PELTELIN.CADD.Common.Xml;

namespace FenvaVia
{
    /// <summary>
    /// Labels the borings in the section views of one alignment: Browse loads the borehole XML file, Label
    /// attaches the "Geotech" property sets to the objects in the alignment's section views (the view is saved
    /// before and restored after).
    /// </summary>
    public class LabelingForm : Form
    {
        internal readonly ComboBox comboBoxAlignments = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Top };
        internal readonly TextBox textBoxXMLFile = new TextBox { Dock = DockStyle.Top, ReadOnly = true };
        internal readonly Button buttonBrowse = new Button { Text = "Browse", Dock = DockStyle.Top };
        internal readonly Button buttonLabel = new Button { Text = "Label", Dock = DockStyle.Top, Enabled = false };
        internal readonly OpenFileDialog openFileDialog1 = new OpenFileDialog { Filter = "xml files (*.xml)|*.xml" };
        private BoreHolesXMLData boreHolesXMLData;

        public LabelingForm()
        {
            Text = "Geotech Labeler";
            Width = 360; Height = 180;
            // Top-docked controls stack in reverse order of adding, so the combo box, added last,
            // sits at the top and Label sits at the bottom.
            Controls.Add(buttonLabel);
            Controls.Add(buttonBrowse);
            Controls.Add(textBoxXMLFile);
            Controls.Add(comboBoxAlignments);
            buttonBrowse.Click += buttonBrowse_Click;
            buttonLabel.Click += buttonLabel_Click;
            foreach (string name in Labeling.GetAlignments()) comboBoxAlignments.Items.Add(name);
            // With no alignments nothing is selected, and Browse then leaves Label disabled even
            // after a file loads.
            if (comboBoxAlignments.Items.Count > 0) comboBoxAlignments.SelectedIndex = 0;
        }

        internal void buttonBrowse_Click(object sender, EventArgs e)
        {
            openFileDialog1.InitialDirectory = GeoTechTools.GetPath();
            if (openFileDialog1.ShowDialog() != DialogResult.OK) return;
            textBoxXMLFile.Text = openFileDialog1.FileName;
            try
            {
                // A failed load leaves the earlier data and Label's enabled state as they were,
                // though the text box already shows the new path.
                boreHolesXMLData = BoreHolesXMLData.DeserializeBoreHolesXMLFile(openFileDialog1.FileName);
                buttonLabel.Enabled = comboBoxAlignments.SelectedItem != null;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        internal void buttonLabel_Click(object sender, EventArgs e)
        {
            Labeling.SaveCurrentZoomExtent();
            Labeling.CreateLasbelPropertySet(null, boreHolesXMLData, comboBoxAlignments.SelectedItem.ToString());
            Labeling.RestoreZoomExtent();
        }
    }
}
