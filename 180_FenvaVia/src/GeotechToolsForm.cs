/*
 * Loads borehole data from an XML file and places it in the open drawing as 2D blocks, 3D objects
 * and, if asked, sample lines, with the work done by calls to GeoTechTools. The Browse handler
 * deserializes the chosen file into the boreHolesXMLData field, runs location, alignment and
 * elevation checks on it, and fills the surface list. The Place handler later reads that same
 * field. The other handlers turn controls on and off as checkboxes, combos and text boxes change,
 * and most of them rewrite buttonPlaceBorings.Enabled, so its value depends on which handler ran
 * last. After a placement run, both Browse and Place are disabled, and nothing in this form
 * enables Browse again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PELTELIN.CADD.Common.Xml;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows.Forms.VisualStyles;

namespace FenvaVia
{
public partial class GeoTechToolsForm : Form
{
    //initialize class of type BoreHolesXMLData
    BoreHolesXMLData boreHolesXMLData = new BoreHolesXMLData();

    public GeoTechToolsForm()
    {
        // Builds the controls and attaches every event handler the rest of this class relies on,
        // so it must run before any handler can fire.
        InitializeComponent();
    }

    private void GeoTechToolsForm_Load(object sender, EventArgs e)
    {
        // The null-conditional leaves the title ending in "(v)" if the assembly name carries no
        // version.
        this.Text = "Place Borehole (v" + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version?.ToString() + ")";
    }

    private void buttonBrowse_Click(object sender, EventArgs e)
    {
        //initialize locationSuccessInfo and elevationSuccessInfo
        List<List<string>> locationSuccessInfo = new List<List<string>>();
        List<List<string>> elevationSuccessInfo = new List<List<string>>();

            // Create XML File Dialog Box
            openFileDialog1.InitialDirectory = GeoTechTools.GetPath();
        // Only one filter entry is defined, so the dialog lists only .xml files.
        openFileDialog1.Filter = "xml files (*.xml)|*.xml";
        openFileDialog1.FilterIndex = 2;
        openFileDialog1.RestoreDirectory = true;

        // Cancelling the dialog leaves the text box, the loaded data and all control states as
        // they were.
        if (openFileDialog1.ShowDialog() == DialogResult.OK)
        {
            // Send XML File Dialog to the Text Box
            String xmlFilePath = openFileDialog1.FileName;
            // The path is shown before parsing, so it stays in the box even if a later step
            // throws.
            textBoxXMLFile.Text = xmlFilePath;
            try
            {

                // Deserialize xmlFile to .Net Class
                boreHolesXMLData = BoreHolesXMLData.DeserializeBoreHolesXMLFile(xmlFilePath);

                //Check the coordinate system defines all key attributes
                locationSuccessInfo = GeoTechTools.CheckLocationInfo(boreHolesXMLData);

                //Validate the alignment coordinate system matches the other coordinate systems
                GeoTechTools.ValidateAlignments(xmlFilePath);

                //Validate the Coordinates and unit attributes are present
                elevationSuccessInfo = GeoTechTools.ConvertLocationXML(xmlFilePath, boreHolesXMLData);

                //Fill combobox with surfaces from drawing
                List<Autodesk.Civil.DatabaseServices.Surface> surfaces;
                // The drawing's surfaces are read before the outcome of the checks is known,
                // although they are only listed in the success branch.
                surfaces = GeoTechTools.GetSurfaces();
                comboBoxSurface.Items.Clear();

                    // The missing-location form appears whenever either check result is a non-null
                    // list, whatever that list holds, and placement controls are then switched
                    // off.
                    if (locationSuccessInfo != null || elevationSuccessInfo != null)
                    {
                        MissingLocationForm missingLocationForm = new MissingLocationForm(locationSuccessInfo, elevationSuccessInfo);
                         missingLocationForm.ShowDialog();

                        checkBoxUseSurface.Enabled = false;
                        buttonPlaceBorings.Enabled = false;
                        checkboxGroupObjects.Enabled = false;
                        checkBoxPlace2D.Enabled = false;
                        checkBoxPlace3D.Enabled = false;
                        comboBoxAlignments.Enabled = false;

                }
                    else
                    {
                        // Index 0 is the "Select Surface" placeholder, and the other handlers
                        // compare against that exact text to tell that no real surface is chosen.
                        comboBoxSurface.Items.Clear();
                        comboBoxSurface.Items.Add("Select Surface");
                        foreach (Autodesk.Civil.DatabaseServices.Surface surface in surfaces)
                        {
                            comboBoxSurface.Items.Add(surface.Name);
                        }
                        if (comboBoxSurface.Items.Count == 0)
                        {
                            checkBoxUseSurface.Enabled = false;
                        }
                        else
                        {
                            // Choosing the placeholder raises
                            // comboBoxSurface_SelectedIndexChanged, which keeps Place disabled
                            // only while Use Surface is checked.
                            comboBoxSurface.SelectedIndex = 0;
                            checkBoxUseSurface.Enabled = true;
                        }

                        checkBoxPlace2D.Enabled = true;
                        checkBoxPlace3D.Enabled = true;
                        if (checkBoxPlace2D.Checked || checkBoxPlace3D.Checked)
                        {
                            buttonPlaceBorings.Enabled = true;
                        }
                        checkboxGroupObjects.Enabled = true;
                    }
                    // This reset runs after either branch. Setting Checked to a new value raises
                    // that checkbox's CheckedChanged handler, so the Place2D, Place3D and Use
                    // Surface handlers may run here and change buttonPlaceBorings again after it
                    // is disabled.
                    comboBoxAlignments.Text = "";
                    buttonPlaceBorings.Enabled = false;
                    checkBoxPlace2D.Checked = false;
                    checkBoxPlace3D.Checked = false;
                    checkBoxUseSurface.Checked = false;
                    textBoxSampleLineLeft.Enabled = false;
                    textBoxSampleLineRight.Enabled = false;
             }
            catch (Exception ex)
            {
                // Any failure in deserializing, validating or reading surfaces lands here, and
                // control states stay as they were before this attempt.
                MessageBox.Show(ex.Message);
            }
            finally
            {
            }
        }
    }

    private void buttonPlaceBorings_Click(object sender, EventArgs e)
    {
        double blockScale;
        // The scale is parsed only when 2D placement is checked, because only the 2D path uses it.
        if (checkBoxPlace2D.Checked && !double.TryParse(textBoxBlockScale.Text, out blockScale))
        {
            MessageBox.Show("Please enter a block scale.");
            return;
        }
        // The wait cursor stays on until the last line of this method and is not restored if a
        // call in between throws.
        Cursor.Current = Cursors.WaitCursor;
        List<string> errors = new List<string>();
        ObjectIdCollection objectIdCollection = new ObjectIdCollection();

        // This condition picks between the two branches. The first branch also requires an
        // alignment selection other than "None Selected", and when that text is "None Selected"
        // nothing is placed and only the cursor is reset.
        if (checkBoxUseSurface.Checked || comboBoxSurface.Text != "Select Surface")
        {
            if (comboBoxAlignments.Text != "None Selected")
            {
                //Place 2D Borehole
                if (checkBoxPlace2D.Checked)
                {
                    // The scale text is multiplied by a fixed factor before being passed on. For
                    // example, the default 2.5 becomes 2.5 × 39.67933 = 99.198325.
                    Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection place2DBoreholeIds = GeoTechTools.Place2DBorehole(boreHolesXMLData, Convert.ToDouble(textBoxBlockScale.Text) * 39.67933);
                    foreach (Autodesk.AutoCAD.DatabaseServices.ObjectId objectId in place2DBoreholeIds)
                    {
                        objectIdCollection.Add(objectId);
                    }
                }
                //Place 3D Borehole
                if (checkBoxPlace3D.Checked)
                {
                    // An empty name is passed when Use Surface is unchecked or no surface item is
                    // selected.
                    string surfaceName = "";
                    if (checkBoxUseSurface.Checked)
                    {
                        if (comboBoxSurface.SelectedItem != null)
                        {
                            surfaceName = comboBoxSurface.SelectedItem.ToString();
                        }
                    }

                    // Place3DBorehole receives the checkbox itself and appends messages to errors,
                    // which are shown after the objects are placed.
                    Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection place3DBoreholeIds = GeoTechTools.Place3DBorehole(boreHolesXMLData, checkBoxUseSurface, surfaceName, errors);
                    foreach (Autodesk.AutoCAD.DatabaseServices.ObjectId objectId in place3DBoreholeIds)
                    {
                        objectIdCollection.Add(objectId);
                    }

                }


                //Set Controls
                buttonPlaceBorings.Enabled = false;

                //Group the Items
                if (checkboxGroupObjects.Checked)
                {
                    // Ids from the 2D and 3D runs are gathered in one collection, so both kinds
                    // end up in a single group.
                    GeoTechTools.GroupItems(objectIdCollection);
                }

                //Regen Display
                GeoTechTools.Regen();


                //Set Controls
                buttonBrowse.Enabled = false;

                //Surface Location Errors
                string locationMessage = "";
                // Each error becomes one line of a single message box, so two errors show as two
                // lines with a trailing newline.
                foreach (string error in errors)
                {
                    locationMessage += error + "\n";
                }
                if (locationMessage != "")
                {
                    MessageBox.Show(locationMessage, "Borehole Surface Error");
                }

                //sample lines
                if (checkBoxSampleLines.Checked)
                {
                    //set sample lines if alignment selection is Using XML Data
                    if (comboBoxAlignments.Text == "Using XML Data")
                    {
                        // With "Using XML Data", the alignment comes from the XML data, and only
                        // the left and right offsets and the selected surface name are passed.
                        GeoTechTools.SetSampleLineData(boreHolesXMLData, Convert.ToDouble(textBoxSampleLineLeft.Text), Convert.ToDouble(textBoxSampleLineRight.Text), comboBoxSurface.SelectedItem.ToString());
                    }
                    //set sample lines if alignment selection is not None Selected
                    else if (comboBoxAlignments.SelectedText != "None Selected")
                    {
                        // Here the chosen alignment name is passed as well, before the offsets and
                        // surface name.
                        GeoTechTools.SetSampleLineData(boreHolesXMLData, comboBoxAlignments.SelectedItem.ToString(), Convert.ToDouble(textBoxSampleLineLeft.Text), Convert.ToDouble(textBoxSampleLineRight.Text), comboBoxSurface.SelectedItem.ToString());
                    }
                }

            }

        }
        else
        {
            //Place 2D Borehole
            if (checkBoxPlace2D.Checked)
            {
                // From here on, this branch repeats the first one step for step, without the
                // alignment-selection test.
                Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection place2DBoreholeIds = GeoTechTools.Place2DBorehole(boreHolesXMLData, Convert.ToDouble(textBoxBlockScale.Text) * 39.67933);
                foreach (Autodesk.AutoCAD.DatabaseServices.ObjectId objectId in place2DBoreholeIds)
                {
                    objectIdCollection.Add(objectId);
                }
            }
            //Place 3D Borehole
            if (checkBoxPlace3D.Checked)
            {
                string surfaceName = "";
                if (checkBoxUseSurface.Checked)
                {
                    if (comboBoxSurface.SelectedItem != null)
                    {
                        surfaceName = comboBoxSurface.SelectedItem.ToString();
                    }
                }

                Autodesk.AutoCAD.DatabaseServices.ObjectIdCollection place3DBoreholeIds = GeoTechTools.Place3DBorehole(boreHolesXMLData, checkBoxUseSurface, surfaceName, errors);
                foreach (Autodesk.AutoCAD.DatabaseServices.ObjectId objectId in place3DBoreholeIds)
                {
                    objectIdCollection.Add(objectId);
                }

            }


            //Set Controls
            buttonPlaceBorings.Enabled = false;


            //Group the Items
            if (checkboxGroupObjects.Checked)
            {
                GeoTechTools.GroupItems(objectIdCollection);
            }

            //Regen Display
            GeoTechTools.Regen();

            //Set Controls
            buttonBrowse.Enabled = false;

            //Surface Location Errors
            string locationMessage = "";
            foreach (string error in errors)
            {
                locationMessage += error + "\n";
            }
            if (locationMessage != "")
            {
                MessageBox.Show(locationMessage, "Borehole Surface Error");
            }

            //sample lines
            if (checkBoxSampleLines.Checked)
            {
                //set sample lines if alignment selection is Using XML Data
                if (comboBoxAlignments.Text == "Using XML Data")
                {
                    GeoTechTools.SetSampleLineData(boreHolesXMLData, Convert.ToDouble(textBoxSampleLineLeft.Text), Convert.ToDouble(textBoxSampleLineRight.Text), comboBoxSurface.SelectedItem.ToString());
                }
                //set sample lines if alignment selection is not None Selected
                else if (comboBoxAlignments.SelectedText != "None Selected")
                {
                    GeoTechTools.SetSampleLineData(boreHolesXMLData, comboBoxAlignments.SelectedItem.ToString(), Convert.ToDouble(textBoxSampleLineLeft.Text), Convert.ToDouble(textBoxSampleLineRight.Text), comboBoxSurface.SelectedItem.ToString());
                }
            }

        }


        // The normal cursor is restored on every path that gets past the block-scale check,
        // including the one where nothing is placed.
        Cursor.Current = Cursors.Default;
    }

    private void checkBoxPlace2D_CheckedChanged(object sender, EventArgs e)
    {
        // Once a file path is shown, this test holds even when the box is being unchecked.
        if (checkBoxPlace2D.Checked == true || textBoxXMLFile.Text != "")
        {

            buttonPlaceBorings.Enabled = true;
        }
        else
        {
            if (!checkBoxPlace3D.Checked)
            {
                buttonPlaceBorings.Enabled = false;
                checkBoxSampleLines.Checked = false;
            }
            else
            {
                // With 3D still checked, Place stays as it was, but sample lines are cleared.
                checkBoxSampleLines.Checked = false;
            }
        }

        // This final test overrides everything above: Place is disabled only while Use Surface is
        // checked with the placeholder selected, and enabled in every other case.
        if (comboBoxSurface.Text == "Select Surface" && checkBoxUseSurface.Checked == true)
        {
            buttonPlaceBorings.Enabled = false;
        }
        else
        {
            buttonPlaceBorings.Enabled = true;
        }
    }

    private void checkBoxPlace3D_CheckedChanged(object sender, EventArgs e)
    {
        // Unlike the 2D handler, this needs both a checked box and a loaded file path.
        if (checkBoxPlace3D.Checked && textBoxXMLFile.Text != "")
        {

            buttonPlaceBorings.Enabled = true;
        }
        else
        {
            if (!checkBoxPlace2D.Checked)
            {
                buttonPlaceBorings.Enabled = false;
            }
            else
            {
                checkBoxSampleLines.Checked = false;
            }
        }

        // As in the 2D handler, this last test decides the final Enabled state of Place.
        if (comboBoxSurface.Text == "Select Surface" && checkBoxUseSurface.Checked == true)
        {
            buttonPlaceBorings.Enabled = false;
        }
        else
        {
            buttonPlaceBorings.Enabled = true;
        }
    }

    private void checkBoxUseSurface_CheckedChanged(object sender, EventArgs e)
    {
        if (checkBoxUseSurface.Checked)
        {
            // Resetting to the placeholder forces a new surface pick. The SelectedIndexChanged
            // handler keeps Place disabled until a real surface is chosen.
            comboBoxSurface.Enabled = true;
            comboBoxSurface.SelectedIndex = 0;
            checkBoxSampleLines.Enabled = true;
            buttonPlaceBorings.Enabled = false;
        }
        else
        {
            comboBoxSurface.Enabled = false;
            buttonPlaceBorings.Enabled = false;
            // Restoring the placeholder text lets the Place handler's "Select Surface" test route
            // to the branch without surface or alignment checks.
            comboBoxSurface.Text = "Select Surface";
            checkBoxSampleLines.Enabled = false;
        }
    }

    private void checkBoxSampleLines_CheckedChanged(object sender, EventArgs e)
    {
        // Alignment names are read from the drawing on every change, including unchecking, but are
        // used only in the "Select Alignment" case.
        List<string> alignments = GeoTechTools.GetAlignmentNames();

        //Check the XML file for Sample Line Alignments defined if Checkbox Status = Checked
        if (checkBoxSampleLines.Checked == true)
        {
            //Check for Alignment Definition in XML Data
            string alignmentSelection = GeoTechTools.CheckAlignmentInData(boreHolesXMLData);

            // CheckAlignmentInData returns one of three texts, and each one sets up the alignment
            // combo differently.
            if (alignmentSelection == "Using XML Data")
            {
                comboBoxAlignments.Items.Clear();
                comboBoxAlignments.Items.Add("Using XML Data");
                comboBoxAlignments.Text = "Using XML Data";
                comboBoxAlignments.Enabled = false;
                // The alignment and offset labels are shown only in this case. The other cases
                // leave their visibility unchanged.
                label4.Visible = true;
                label5.Visible = true;
                label6.Visible = true;
                //If no surface is to be used, enable generate sample lines button
                if (!checkBoxUseSurface.Checked)
                {
                    buttonPlaceBorings.Enabled = true;
                }
                else
                {
                    //if surface selection is not "Select Surface" continue to enable generate sample lines button
                    if (comboBoxSurface.Text != "Select Surface")
                    {
                        buttonPlaceBorings.Enabled = true;
                    }
                    //if surface selection is "Select Surface" dont enable generate sample lines button
                    else
                    {
                        buttonPlaceBorings.Enabled = false;
                    }
                }
            }
            else if (alignmentSelection == "Mixed")
            {
                comboBoxAlignments.Enabled = false;
                // Unchecking from inside this handler runs it again in its unchecked branch before
                // the lines below run. If the alignment combo is empty, that run disables the
                // surface combo and shows "No Alignments Found".
                checkBoxSampleLines.Checked = false;
                checkBoxSampleLines.Enabled = false;
                comboBoxAlignments.Text = "";
            }

            else if (alignmentSelection == "Select Alignment")
            {
                comboBoxAlignments.Enabled = true;
                comboBoxAlignments.Items.Clear();
                foreach (string alignment in alignments)
                {
                    comboBoxAlignments.Items.Add(alignment);
                }

                // Place stays off until an alignment selection raises
                // comboBoxAlignments_SelectedIndexChanged.
                buttonPlaceBorings.Enabled = false;
            }

            // Selecting the first item raises comboBoxAlignments_SelectedIndexChanged, which may
            // enable Place again.
            if (comboBoxAlignments.Items.Count > 0)
            {
                comboBoxAlignments.SelectedIndex = 0;
            }
            // The offset boxes are enabled after any of the three outcomes, the "Mixed" case
            // included.
            textBoxSampleLineLeft.Enabled = true;
            textBoxSampleLineRight.Enabled = true;
        }
        else
        {
            // An empty alignment list leaves the offset boxes and alignment combo as they were.
            if (comboBoxAlignments.Items.Count == 0)
            {
                comboBoxSurface.Enabled = false;
                string message = "No Alignments Found";
                string title = "No Alignments";
                MessageBox.Show(message, title);
            }
            else
            {
                // Selecting index 0 before clearing the text raises
                // comboBoxAlignments_SelectedIndexChanged, and that handler does nothing while
                // sample lines are unchecked.
                comboBoxAlignments.SelectedIndex = 0;
                textBoxSampleLineLeft.Enabled = false;
                textBoxSampleLineRight.Enabled = false;
                comboBoxAlignments.Enabled = false;
                comboBoxAlignments.Text = "";
            }
                       
        }
    }

    private void textBoxSampleLineRight_TextChanged(object sender, EventArgs e)
    {
        double n;
        // Three outcomes: a number enables Place, an empty box disables it, and any other text is
        // replaced with the default.
        if (!double.TryParse(textBoxSampleLineRight.Text, out n))
        {
            if (textBoxSampleLineRight.Text != "")
            {
                MessageBox.Show("Please enter only numbers. Field reset to 100.");
                // Resetting the text raises this handler again. "100" parses, so the nested call
                // enables Place; for example, typing "abc" ends with the box at 100 and Place
                // enabled.
                textBoxSampleLineRight.Text = "100";
            }
            else
            {
                buttonPlaceBorings.Enabled = false;
            }
        }
        else
        {
            buttonPlaceBorings.Enabled = true;
        }
    }

    private void textBoxSampleLineLeft_TextChanged(object sender, EventArgs e)
    {
        double n;
        // Mirrors the right-offset handler, with the same default of 100 and the same re-entry on
        // reset.
        if (!double.TryParse(textBoxSampleLineLeft.Text, out n))
        {
            if (textBoxSampleLineLeft.Text != "")
            {
                MessageBox.Show("Please enter only numbers. Field reset to 100.");
                textBoxSampleLineLeft.Text = "100";
            }
            else
            {
                buttonPlaceBorings.Enabled = false;
            }
        }
        else
        {
            buttonPlaceBorings.Enabled = true;
        }
    }

    private void textBoxBlockScale_TextChanged(object sender, EventArgs e)
    {
        double n;
        // Same pattern as the offset boxes, but the reset value is 2.5, matching the designer
        // default. That value then reaches the Place handler's scale multiplication.
        if (!double.TryParse(textBoxBlockScale.Text, out n))
        {
            if (textBoxBlockScale.Text != "")
            {
                MessageBox.Show("Please enter only numbers. Field reset to 2.5.");
                textBoxBlockScale.Text = "2.5";
            }
            else
            {
                buttonPlaceBorings.Enabled = false;
            }
        }
        else
        {
            buttonPlaceBorings.Enabled = true;
        }
    }

    private void comboBoxSurface_SelectedIndexChanged(object sender, EventArgs e)
    {
        // Place is enabled only for a real surface under Use Surface and with 2D or 3D checked.
        // Other combinations leave it unchanged.
        if (comboBoxSurface.Text == "Select Surface" && checkBoxUseSurface.Checked == true)
        {
            buttonPlaceBorings.Enabled = false;
        }
        else
        {
            if (comboBoxSurface.Text != "Select Surface" && checkBoxUseSurface.Checked == true)
            {
                if (checkBoxPlace2D.Checked || checkBoxPlace3D.Checked)
                {
                    buttonPlaceBorings.Enabled = true;
                }
            }
        }
    }

    private void comboBoxAlignments_SelectedIndexChanged(object sender, EventArgs e)
    {
        if (comboBoxSurface.Text == "None Selected" && checkBoxSampleLines.Checked == true)
        {
            buttonPlaceBorings.Enabled = false;
        }
        else
        {
            // Place is enabled when sample lines are checked and the alignment text is not "None
            // Selected". In every other case this handler leaves Place as it is.
            if (comboBoxAlignments.Text != "None Selected" && checkBoxSampleLines.Checked == true)
            {
                buttonPlaceBorings.Enabled = true;
            }
        }
    }
}
}
