/*
 * Gathers the settings for placing boreholes and passes them, as one BoreholeApplicationData, to a
 * placement action chosen at construction. The parameterless constructor uses
 * PlaceBoreInPlan.DrawBoreholes, while code inside the add-in can pass its own action. Browse only
 * fills the file box; Place reads the XML, copies the choices into the data object, calls the
 * action and closes the form. Nothing in this form fills the surface list: PlaceBoreInModel fills
 * it through Helper.BuildSurfaceComboBox before showing the form.
 */
using System;
using System.Globalization;
using System.Windows.Forms;
using Bentley.RalmeNo.GeometryModel.SDK;
using PELTELIN.CADD.Common.Xml;

namespace ORDGeotechnicalTools
{
    /// <summary>
    /// Borehole placement choices: the borehole XML file, the elevation source (the chosen terrain surface or the
    /// file's elevations), cell scale, bore diameter and an optional named group. Place reads the file and hands the
    /// choices to the placement (plan by default).
    /// </summary>
    public class FormPlaceBoreInPlan : Form
    {
        internal readonly TextBox textBoxXmlFile = new TextBox { Left = 12, Top = 12, Width = 290 };
        internal readonly Button buttonBrowse = new Button { Text = "Browse...", Left = 310, Top = 10, Width = 80 };
        internal readonly RadioButton radioButtonUseSurface = new RadioButton { Text = "Surface elevation", Left = 12, Top = 45, Width = 130, Checked = true };
        internal readonly RadioButton radioButtonUseXmlElevation = new RadioButton { Text = "XML elevation", Left = 12, Top = 70, Width = 130 };
        internal readonly ComboBox comboBoxSurface = new ComboBox { Left = 150, Top = 45, Width = 240, DropDownStyle = ComboBoxStyle.DropDownList };
        internal readonly Label labelCellScale = new Label { Text = "Cell scale:", Left = 12, Top = 103, Width = 90 };
        internal readonly TextBox textBoxCellScale = new TextBox { Text = "1", Left = 105, Top = 100, Width = 60 };
        internal readonly Label labelBoreDiameter = new Label { Text = "Bore diameter:", Left = 180, Top = 103, Width = 90 };
        internal readonly TextBox textBoxBoreDiameter = new TextBox { Text = "5", Left = 275, Top = 100, Width = 60 };
        internal readonly CheckBox checkBoxGroupElements = new CheckBox { Text = "Named group:", Left = 12, Top = 133, Width = 110 };
        internal readonly TextBox textBoxGroupName = new TextBox { Left = 125, Top = 131, Width = 265 };
        internal readonly Button buttonPlace = new Button { Text = "Place", Left = 230, Top = 165, Width = 75 };
        internal readonly Button buttonCancel = new Button { Text = "Cancel", Left = 315, Top = 165, Width = 75 };
        private readonly Action<BoreholeApplicationData> place;

        public FormPlaceBoreInPlan() : this(PlaceBoreInPlan.DrawBoreholes)
        {
        }

        internal FormPlaceBoreInPlan(Action<BoreholeApplicationData> place)
        {
            this.place = place;
            Text = "Place Boreholes";
            Width = 415; Height = 235;
            // The saved cell scale replaces the "1" from the field initializer. It is written with
            // the current culture, which is also the culture the TryParse in buttonPlace_Click
            // uses to read it back.
            textBoxCellScale.Text = Properties.Settings.Default.CellScale.ToString(CultureInfo.CurrentCulture);
            Controls.AddRange(new Control[] { textBoxXmlFile, buttonBrowse, radioButtonUseSurface, radioButtonUseXmlElevation, comboBoxSurface,
                labelCellScale, textBoxCellScale, labelBoreDiameter, textBoxBoreDiameter, checkBoxGroupElements, textBoxGroupName, buttonPlace, buttonCancel });
            buttonBrowse.Click += buttonBrowse_Click;
            buttonPlace.Click += buttonPlace_Click;
            buttonCancel.Click += (s, e) => Close();
        }

        internal void buttonBrowse_Click(object sender, EventArgs e)
        {
            // Choosing a file only puts its path in the text box; nothing is read until Place is
            // clicked, so a typed path works as well.
            using (OpenFileDialog dialog = new OpenFileDialog { Filter = "Borehole XML (*.xml)|*.xml", Title = "Borehole XML file" })
            {
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    textBoxXmlFile.Text = dialog.FileName;
            }
        }

        /// <summary>Reads the XML file and places its boreholes with the form's choices; the form closes after placing.</summary>
        internal void buttonPlace_Click(object sender, EventArgs e)
        {
            BoreholeApplicationData data = new BoreholeApplicationData();
            data.xmlFilename = textBoxXmlFile.Text;
            try
            {
                // If the file can't be read or parsed, its exception message is shown and the
                // method returns before anything is placed. The form stays open, so another file
                // can be chosen.
                data.boreHolesXMLData = BoreHolesXMLData.DeserializeBoreHolesXMLFile(data.xmlFilename);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Could not read borehole file " + data.xmlFilename + ": " + ex.Message, "Error");
                return;
            }
            // A disabled surface radio button counts as not chosen even when it is checked. When
            // this is false, the placement uses the XML's own elevations.
            data.UseSurfaceElevation = radioButtonUseSurface.Enabled && radioButtonUseSurface.Checked;
            // The as cast gives null when nothing is selected; PlaceBoreInModel.DrawBoreholes then
            // uses the surface only if this is not null.
            data.terrainSurface = comboBoxSurface.SelectedItem as TerrainSurface;
            double value;
            // Text that doesn't parse, such as "abc" or an empty box, leaves the cell scale (or,
            // below, the bore diameter) at the value the new data object starts with, and no
            // message is shown.
            if (double.TryParse(textBoxCellScale.Text, out value))
                data.cellScale = value;
            if (double.TryParse(textBoxBoreDiameter.Text, out value))
                data.boreDiameter = value;
            data.groupElements = checkBoxGroupElements.Checked;
            data.groupName = textBoxGroupName.Text;
            // The action runs before Close, so an exception thrown by the placement skips Close
            // and leaves the form open.
            place(data);
            Close();
        }
    }
}
