/*
 * Dialog that gathers the options for the DeCloak command: a target layer, a color and a
 * lineweight. The constructor fills the layer combo from the active drawing's layer table,
 * skipping names that contain a pipe, which AutoCAD uses for xref-dependent layers. Each checkbox
 * enables its matching control. The color and weight buttons open AutoCAD's own dialogs and store
 * the picks in the public fields color and lineWeight, which DeCloak reads after the dialog
 * returns OK.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;



using acad = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Autodesk.AutoCAD.Colors;

namespace ObjectDeCloaker
{
    public partial class MainForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Left at its default until the color button is used.
        /// </summary>
        public Color color;
        /// <summary>
        /// Defaults to ByLayer, so ticking the weight box without picking applies ByLayer.
        /// </summary>
        public LineWeight lineWeight = LineWeight.ByLayer;
        private ColorDialog colorDialog1;
        private Button buttonColor;
        private Button buttonProcess;
        private Button button3;
        private Label labelByLayer;
        private PictureBox pictureBoxColor;
        private Button buttonWeight;
        /// <summary>
        /// Internal so DeCloak can read the checkbox states and the combo text directly.
        /// </summary>
        internal CheckBox checkBoxLayer;
        internal ComboBox comboBoxLayer;
        internal CheckBox checkBoxColor;
        internal CheckBox checkBoxWeight;
        private Label labelWeight;

        public MainForm()
        {
            InitializeComponent();

            Document doc;

            // Layers come from the active document, the same one DeCloak later edits.
            doc = acad.DocumentManager.MdiActiveDocument;


            Database db = doc.Database;

            using (Transaction t1 = db.TransactionManager.StartTransaction())
            {

                var layerTable =
                    t1.GetObject(db.LayerTableId, OpenMode.ForRead)
                    as LayerTable;

                foreach (var id in layerTable)
                {
                    var layer =
                        t1.GetObject(id, OpenMode.ForWrite)
                        as LayerTableRecord;
                    string layerName = layer.Name;
                    if (!layerName.Contains("|"))
                    {
                        comboBoxLayer.Items.Add(layer.Name);
                    }

                }
            }
            // Because the combo is Sorted, Items[0] is the first layer name in sort order, which
            // becomes the default target.
            comboBoxLayer.Text = comboBoxLayer.Items[0].ToString();

        }

        private void button1_Click(object sender, EventArgs e)
        {

            Autodesk.AutoCAD.Windows.ColorDialog cd = new Autodesk.AutoCAD.Windows.ColorDialog();
            if (cd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {

                // The ByLayer label is shown because the swatch alone, built from ColorValue, does
                // not tell a ByLayer color apart.
                if (cd.Color.IsByLayer)
                {
                    labelByLayer.Visible = true;
                }
                else
                {
                    labelByLayer.Visible = false;
                }
                color = cd.Color;

                System.Drawing.Color dnColor;
                dnColor = new System.Drawing.Color();

                // The swatch uses only the RGB of ColorValue; alpha is left at its FromArgb
                // default.
                dnColor = System.Drawing.Color.FromArgb(cd.Color.ColorValue.R, cd.Color.ColorValue.G, cd.Color.ColorValue.B);
                pictureBoxColor.BackColor = dnColor;

            }
        }

        private void buttonWeight_Click(object sender, EventArgs e)
        {
            Autodesk.AutoCAD.Windows.LineWeightDialog lwd = new Autodesk.AutoCAD.Windows.LineWeightDialog();

            if (lwd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                lineWeight = lwd.LineWeight;
                string stLw = lineWeight.ToString();


                // Numeric enum names become millimetres, for example LineWeight013 gives "013",
                // then "0.13" after the dot at index 1, then "0.13 mm"; names such as ByLayer or
                // ByBlock are shown unchanged.
                if (stLw.StartsWith("Line"))
                {
                    stLw = stLw.Replace("LineWeight", "");
                    stLw = stLw.Insert(1, ".");
                    stLw = stLw + " mm";

                    labelWeight.Text = stLw;
                }
                else
                {
                    labelWeight.Text = lineWeight.ToString();
                }

            }

        }

        /// <summary>
        /// The designer starts the combo and both buttons disabled, so each becomes usable only
        /// while its checkbox is ticked.
        /// </summary>
        private void checkBoxLayer_CheckedChanged(object sender, EventArgs e)
        {
            if (checkBoxLayer.Checked)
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
            if (checkBoxColor.Checked)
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
            if (checkBoxWeight.Checked)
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
