using System.Windows.Forms;

namespace GalveRex
{
    /// <summary>
    /// Window for a workset's properties; the key-in makes one and does not show it.
    /// </summary>
    public class formWorksetProperties : Form
    {
        public formWorksetProperties()
        {
            Text = "Workset Properties";
        }
    }
}
