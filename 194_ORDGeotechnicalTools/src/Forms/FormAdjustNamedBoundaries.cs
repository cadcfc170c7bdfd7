/*
 * A fixed-size dialog that asks for one value as text, defaulting to 5, and ends with OK or
 * Cancel. Its controls are internal, so the code that shows it can read the clearance box and the
 * dialog result.
 */
using System.Windows.Forms;

namespace ORDGeotechnicalTools
{
    /// <summary>
    /// Asks for the clearance (master units) kept between the deepest borehole and a named boundary's bottom.
    /// </summary>
    public class FormAdjustNamedBoundaries : Form
    {
        internal readonly Label labelBottomClearance = new Label { Text = "Bottom clearance:", Left = 12, Top = 15, Width = 110 };
        internal readonly TextBox textBoxBottomClearance = new TextBox { Text = "5", Left = 125, Top = 12, Width = 80 };
        internal readonly Button buttonOK = new Button { Text = "OK", Left = 45, Top = 45, DialogResult = DialogResult.OK };
        internal readonly Button buttonCancel = new Button { Text = "Cancel", Left = 130, Top = 45, DialogResult = DialogResult.Cancel };

        public FormAdjustNamedBoundaries()
        {
            Text = "Adjust Named Boundaries";
            Width = 240; Height = 115;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Controls.AddRange(new Control[] { labelBottomClearance, textBoxBottomClearance, buttonOK, buttonCancel });
            // Enter presses OK and Escape presses Cancel; each button carries a dialog result, so
            // either one closes a modal showing with that result.
            AcceptButton = buttonOK;
            CancelButton = buttonCancel;
        }
    }
}
