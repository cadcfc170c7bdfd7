/*
 * Holds one cross-hatch tool's settings as strings behind a small panel that shows only a label.
 * Callers fill the values through the two setters and read each one back through its getter.
 * Values come back unchanged except the two line angles: they are stored as degree text and
 * returned as radian text.
 */
namespace APP.Landscape.Forms.ToolSettingsControls
{
    internal class CrossHatchShapeElement : System.Windows.Forms.UserControl
    {
        private System.Windows.Forms.Label lblCrossHatchSettings;
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Every setting starts as an empty string, so getters called before the setters return
        /// empty text and the angle getters return "0".
        /// </summary>
        string ActiveLibrary = "";
        string ActiveCell = "";
        string ActiveColor = "";
        string ActiveWeight = "";
        string ActiveStyle = "";
        string Line1_Angle = "";
        string Line1_Spacing = "";
        string Line2_Angle = "";
        string Line2_Spacing = "";

        internal CrossHatchShapeElement()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblCrossHatchSettings = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblCrossHatchSettings
            // 
            this.lblCrossHatchSettings.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCrossHatchSettings.Location = new System.Drawing.Point(7, 4);
            this.lblCrossHatchSettings.Name = "lblCrossHatchSettings";
            this.lblCrossHatchSettings.Size = new System.Drawing.Size(320, 28);
            this.lblCrossHatchSettings.TabIndex = 0;
            this.lblCrossHatchSettings.Text = "Settings Group :: Settings Name";
            this.lblCrossHatchSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // CrossHatchShapeElement
            // 
            this.Controls.Add(this.lblCrossHatchSettings);
            this.Name = "CrossHatchShapeElement";
            this.Size = new System.Drawing.Size(336, 36);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Joins the two names with " :: ", so "Hatch" and "Default" show as "Hatch :: Default".
        /// </summary>
        internal void SetSettingsLabel(string group_name, string setting_name)
        {
            this.lblCrossHatchSettings.Text = group_name + " :: " + setting_name;
        }

        internal void SetActiveSymbology(string color, string weight, string style)
        {
            this.ActiveColor = color;
            this.ActiveWeight = weight;
            this.ActiveStyle = style;
        }

        /// <summary>
        /// Values are stored as given with no checks. The angle getters read angle1 and angle2 as
        /// degrees.
        /// </summary>
        internal void SetHatchDefinition(string libraryname, string cellname, string angle1, string spacing1, string angle2, string spacing2)
        {
            this.ActiveLibrary = libraryname;
            this.ActiveCell = cellname;
            this.Line1_Angle = angle1;
            this.Line1_Spacing = spacing1;
            this.Line2_Angle = angle2;
            this.Line2_Spacing = spacing2;
        }

        internal string GetCellLibrary()
        {
            return this.ActiveLibrary;
        }

        internal string GetCellName()
        {
            return this.ActiveCell;
        }

        internal string GetActiveColor()
        {
            return this.ActiveColor;
        }

        internal string GetActiveWeight()
        {
            return this.ActiveWeight;
        }

        internal string GetActiveStyle()
        {
            return this.ActiveStyle;
        }

        internal string GetLine1Angle()
        {
            // ToString is called without a culture, so the decimal separator in the returned text
            // follows the current culture.
            return  this.ConvertDegToRadians(this.Line1_Angle).ToString();
        }

        internal string GetLine1Spacing()
        {
            return this.Line1_Spacing;
        }

        internal string GetLine2Angle()
        {
            return this.ConvertDegToRadians(this.Line2_Angle).ToString();
        }

        internal string GetLine2Spacing()
        {
            return this.Line2_Spacing;
        }

        /// <summary>
        /// Parses with NumberStyles.Any and the current culture. Null, empty or unparsable text
        /// gives 0. For example, "90" gives 90 × π / 180 ≈ 1.5708, and "abc" gives 0.
        /// </summary>
        private double ConvertDegToRadians(string degrees_text)
        {
            double input_value = 0;
            double radian_value = 0;

            if (double.TryParse(degrees_text, System.Globalization.NumberStyles.Any, null, out input_value))
            {
                input_value  = double.Parse(degrees_text);
                radian_value = input_value * (System.Math.PI / 180.0);
            }
            else 
            {
                radian_value = 0.0;
            }

            return radian_value;
        }
    }
}
