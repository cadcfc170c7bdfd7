// Stand-in for the host's form base class (Bentley.MstnPlatformNET.WinForms.Adapter): a plain Windows form that can be
// attached to the host as a top-level window of an add-in.
using System.Windows.Forms;

namespace Bentley.MstnPlatformNET.WinForms
{
    public class Adapter : Form
    {
        public void AttachAsTopLevelForm(AddIn addIn, bool persistPosition)
        {
            AttachedAddIn = addIn;
        }

        public AddIn AttachedAddIn { get; private set; }
    }
}
