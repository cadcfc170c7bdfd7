/*
 * Lays out a caption and four label and text box pairs (level, color, style, weight), one pair per
 * row, 24 pixels apart. Callers set the caption with SetSettingsLabel and the boxes with
 * SetActiveSymbology. They read the boxes back through the four Get methods, which return the text
 * as it stands at that moment, including anything the user has typed.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace APP.Landscape.Forms.ToolSettingsControls
{
    /// <summary>
    /// The Place Linear panel of the tool settings window: it names the item's settings group and setting and holds
    /// the symbology (level, color, style, weight) that the LINEAR setting gives and that GetToolSettings hands to the
    /// host.
    /// </summary>
    internal class PlaceLinear : UserControl
    {
        private Label lblSettings;
        private Label lblLevel;
        private Label lblColor;
        private Label lblStyle;
        private Label lblWeight;
        private TextBox txtLevel;
        private TextBox txtColor;
        private TextBox txtStyle;
        private TextBox txtWeight;
        /// <summary>
        /// Stays null because InitializeComponent creates no components; Dispose checks for null
        /// before disposing it.
        /// </summary>
        private Container components = null;

        internal PlaceLinear()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblSettings = new Label();
            this.lblLevel = new Label();
            this.lblColor = new Label();
            this.lblStyle = new Label();
            this.lblWeight = new Label();
            this.txtLevel = new TextBox();
            this.txtColor = new TextBox();
            this.txtStyle = new TextBox();
            this.txtWeight = new TextBox();
            this.SuspendLayout();
            this.lblSettings.Location = new Point(3, 3);
            this.lblSettings.Name = "lblSettings";
            this.lblSettings.Size = new Size(249, 16);
            Label[] labels = { lblLevel, lblColor, lblStyle, lblWeight };
            TextBox[] boxes = { txtLevel, txtColor, txtStyle, txtWeight };
            string[] names = { "Level", "Color", "Style", "Weight" };
            for (int i = 0; i < labels.Length; i++)
            {
                labels[i].Location = new Point(3, 25 + i * 24);
                labels[i].Name = "lbl" + names[i];
                labels[i].Size = new Size(60, 16);
                labels[i].Text = names[i];
                boxes[i].Location = new Point(66, 22 + i * 24);
                boxes[i].Name = "txt" + names[i];
                boxes[i].Size = new Size(186, 20);
                boxes[i].TabIndex = i;
                this.Controls.Add(labels[i]);
                this.Controls.Add(boxes[i]);
            }
            this.Controls.Add(this.lblSettings);
            this.Name = "PlaceLinear";
            this.Size = new Size(255, 120);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Joins the two names with " - ", so group "Roads" and setting "Edge" show as "Roads -
        /// Edge".
        /// </summary>
        internal void SetSettingsLabel(string group_name, string settings_name)
        {
            lblSettings.Text = group_name + " - " + settings_name;
        }

        internal void SetActiveSymbology(string level, string color, string style, string weight)
        {
            txtLevel.Text = level;
            txtColor.Text = color;
            txtStyle.Text = style;
            txtWeight.Text = weight;
        }

        internal string GetActiveLevel() { return txtLevel.Text; }

        internal string GetActiveColor() { return txtColor.Text; }

        internal string GetActiveStyle() { return txtStyle.Text; }

        internal string GetActiveWeight() { return txtWeight.Text; }
    }
}
