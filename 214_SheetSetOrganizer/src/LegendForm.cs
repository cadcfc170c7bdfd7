using System.Drawing;
using System.Windows.Forms;

namespace SheetSetOrganizer
{
    /// <summary>
    /// Help › Legend: what the organizer's colours and marks mean (read-only grid cells, changed values, selected
    /// sheet sets and components, components with sheets in the selected sheet sets).
    /// </summary>
    public class LegendForm : Form
    {
        public LegendForm()
        {
            Text = "Legend";
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(380, 150);
            AddEntry(0, Color.FromArgb(235, 235, 235), SystemColors.ControlText, "Read-only column (not edited in the grid)");
            AddEntry(1, SystemColors.Window, Color.Green, "Changed value, not saved yet");
            AddEntry(2, Color.LightGreen, SystemColors.ControlText, "Selected sheet set or component");
            AddEntry(3, SystemColors.Window, SystemColors.ControlText, "Component image: open folder = has sheets in the selected sheet sets");
            var closeButton = new Button { Name = "btnClose", Text = "Close", Left = 293, Top = 118, Width = 75, DialogResult = DialogResult.Cancel };
            closeButton.Click += (s, e) => Close();
            Controls.Add(closeButton);
            CancelButton = closeButton;
        }

        private void AddEntry(int row, Color back, Color fore, string text)
        {
            Controls.Add(new Label { Left = 12, Top = 12 + row * 26, Width = 40, Height = 20, BackColor = back, ForeColor = fore, BorderStyle = BorderStyle.FixedSingle, Text = "Abc" });
            Controls.Add(new Label { Name = "label" + row, Left = 60, Top = 14 + row * 26, Width = 310, Text = text });
        }
    }
}
