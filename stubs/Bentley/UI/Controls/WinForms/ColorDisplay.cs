// Stand-in for the host's colour swatch (Bentley.UI.Controls.WinForms.ColorDisplay): a panel painted in its Color.
using System.Windows.Forms;

namespace Bentley.UI.Controls.WinForms
{
    public class ColorDisplay : Panel
    {
        public System.Drawing.Color Color
        {
            get { return BackColor; }
            set { BackColor = value; }
        }
    }
}
