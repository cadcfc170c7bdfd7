/*
 * A dialog that collects the options for the DeCloak command: a target layer, a color and a
 * lineweight, each switched on by its own check box. The constructor fills the layer list from the
 * active drawing. The two button handlers open AutoCAD's color and lineweight pickers and store
 * the picks in the public color and lineWeight fields. The CheckedChanged handlers enable or
 * disable the matching input, and the caller reads the check boxes, the combo text and both fields
 * after ShowDialog returns OK.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;

namespace ObjectDeCloaker
{
    public partial class MainForm : Form
    {
        /// <summary>
        /// Stays null until a color is picked in button1_Click.
        /// </summary>
        public Autodesk.AutoCAD.Colors.Color color;
        /// <summary>
        /// Starts as ByLayer, which matches the label's initial ByLayer text before any pick.
        /// </summary>
        public LineWeight lineWeight = LineWeight.ByLayer;
        public MainForm()
        {
            InitializeComponent();

            // Needs an active document, because its layer table is the only source of the list.
            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Autodesk.AutoCAD.DatabaseServices.Database db = doc.Database;
            using (Transaction transaction = db.TransactionManager.StartTransaction())
            {
                LayerTable lt = transaction.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;

                foreach (ObjectId layerId in lt)
                {
                    var layer = transaction.GetObject(layerId, OpenMode.ForWrite) as LayerTableRecord;
                    string title = layer.Name;
                    // Names containing a vertical bar, which AutoCAD uses for layers from external
                    // references, are left out of the list.
                    if (title.Contains("|") == false)
                    {
                        comboBoxLayer.Items.Add(layer.Name);
                    }
                }
            }
            // Items is sorted, so this preselects the alphabetically first layer name.
            comboBoxLayer.Text = comboBoxLayer.Items[0].ToString();
        }
        private void button1_Click(object sender, EventArgs e)
        {
            Autodesk.AutoCAD.Windows.ColorDialog frmColor = new Autodesk.AutoCAD.Windows.ColorDialog();
            if (frmColor.ShowDialog() == DialogResult.OK)
            {
                // labelByLayer is shown only when the pick is ByLayer, which the swatch alone
                // would not make clear.
                if (frmColor.Color.IsByLayer == true)
                {
                    labelByLayer.Visible = true;
                }
                else
                {
                    labelByLayer.Visible = false;
                }
                color = frmColor.Color;
                System.Drawing.Color c1 = new System.Drawing.Color();
                // The swatch takes only the RGB parts of the picked color's ColorValue.
                c1 = System.Drawing.Color.FromArgb(frmColor.Color.ColorValue.R, frmColor.Color.ColorValue.G, frmColor.Color.ColorValue.B);
                pictureBoxColor.BackColor = c1;
            }
        }

        private void buttonWeight_Click(object sender, EventArgs e)
        {
            Autodesk.AutoCAD.Windows.LineWeightDialog frmweight = new Autodesk.AutoCAD.Windows.LineWeightDialog();
            if (frmweight.ShowDialog() == DialogResult.OK)
            {
                lineWeight = frmweight.LineWeight;
                string testStr = lineWeight.ToString();
                // Enum names such as LineWeight025 become millimetre text: stripping the prefix
                // leaves 025, inserting a point after the first digit gives 0.25, and adding the
                // unit gives 0.25 mm; LineWeight211 becomes 2.11 mm.
                if (testStr.StartsWith("Line"))
                {
                    testStr = testStr.Replace("LineWeight", "");
                    testStr = testStr.Insert(1, ".");
                    testStr += " mm";
                    labelWeight.Text = testStr;
                }
                else
                {
                    // Other values, such as ByLayer or ByBlock, are shown by their enum name.
                    labelWeight.Text = lineWeight.ToString();
                }
            }
        }

        private void checkBoxLayer_CheckedChanged(object sender, EventArgs e)
        {
            // The combo can only be used while its check box is ticked, and DeCloak also ignores
            // the layer unless the box is ticked.
            if (checkBoxLayer.Checked == true)
            {
                comboBoxLayer.Enabled = true;
            }
            else
            {
                comboBoxLayer.Enabled = false;
            }
        }

        private void checkBoxColor_CheckedChanged(object sender, EventArgs e)
        {
            // The color button can only be used while its check box is ticked.
            if (checkBoxColor.Checked == true)
            {
                buttonColor.Enabled = true;
            }
            else
            {
                buttonColor.Enabled = false;
            }
        }

        private void checkBoxWeight_CheckedChanged(object sender, EventArgs e)
        {
            // The weight button can only be used while its check box is ticked.
            if (checkBoxWeight.Checked == true)
            {
                buttonWeight.Enabled = true;
            }
            else
            {
                buttonWeight.Enabled = false;
            }
        }
    }
}
