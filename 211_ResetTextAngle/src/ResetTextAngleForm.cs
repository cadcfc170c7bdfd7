using System;
using System.Globalization;
using System.Windows.Forms;

namespace ResetTextAngle
{
    /// <summary>
    /// Options of the Reset Text Angle tool (ResetTextAngleTool): the degrees to rotate text by and whether to use the view angle.
    /// Each entry sets the tool's option as it changes.
    /// </summary>
    public partial class ResetTextAngleForm : Form
    {
        public ResetTextAngleForm()
        {
            InitializeComponent();
        }

        private void textBoxDegrees_TextChanged(object sender, EventArgs e)
        {
            double degrees;
            if (double.TryParse(textBoxDegrees.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out degrees))
                ResetTextAngleTool.degreesToRotate = degrees;
        }

        private void checkBoxViewAngle_CheckedChanged(object sender, EventArgs e)
        {
            ResetTextAngleTool.viewAngle = checkBoxViewAngle.Checked;
        }
    }
}
