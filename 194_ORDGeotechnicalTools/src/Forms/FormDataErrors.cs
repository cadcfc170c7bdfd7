using System.Windows.Forms;

namespace ORDGeotechnicalTools
{
    /// <summary>
    /// Lists the boreholes that could not be placed (the caller binds the error list to the grid).
    /// </summary>
    public class FormDataErrors : Form
    {
        internal readonly DataGridView dataGridViewErrors = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
        internal readonly Button buttonOK = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };

        public FormDataErrors()
        {
            Text = "Borehole Data Errors";
            Width = 520; Height = 300;
            Controls.Add(dataGridViewErrors);
            Controls.Add(buttonOK);
            AcceptButton = buttonOK;
            buttonOK.Click += (s, e) => Close();
        }
    }
}
