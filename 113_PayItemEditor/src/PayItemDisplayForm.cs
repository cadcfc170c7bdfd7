using System.Drawing;
using System.Windows.Forms;

namespace PayItemEditor
{
    /// <summary>Shows the details of a pay item (the one Add found already in the catalog), read-only, until OK.</summary>
    public class PayItemDisplayForm : Form
    {
        public PayItemDisplayForm(PayItemDisplayData payItemDisplayData)
        {
            PayItem = payItemDisplayData;
            Text = "Pay Item " + payItemDisplayData.PayItemId.Trim();
            ClientSize = new Size(420, 240);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            string[,] rows =
            {
                { "Pay Item Id", payItemDisplayData.PayItemId },
                { "Description", payItemDisplayData.PayItemDescription },
                { "Group Id", payItemDisplayData.GroupId },
                { "Unit of Measure", payItemDisplayData.UnitOfMeasure },
                { "Compute Method", payItemDisplayData.ComputeMethod },
                { "Compute Method 3D", payItemDisplayData.ComputeMethod3D },
                { "Compute Method Description", payItemDisplayData.ComputeMethodDescription }
            };
            for (int i = 0; i < rows.GetLength(0); i++)
            {
                Controls.Add(new Label { Text = rows[i, 0], Location = new Point(10, 10 + i * 26), Size = new Size(150, 20) });
                Controls.Add(new TextBox { Text = rows[i, 1], ReadOnly = true, Location = new Point(165, 8 + i * 26), Size = new Size(245, 20) });
            }
            Button buttonOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(335, 205) };
            Controls.Add(buttonOK);
            AcceptButton = buttonOK;
        }

        public PayItemDisplayData PayItem { get; }
    }
}
