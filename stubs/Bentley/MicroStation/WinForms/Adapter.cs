// Stand-in for the host's older form base class (Bentley.MicroStation.WinForms.Adapter): a plain Windows form that can be
// attached to the host as a top-level window of an add-in.
using System.Windows.Forms;

namespace Bentley.MicroStation.WinForms
{
    public class Adapter : Form
    {
        public void AttachAsTopLevelForm(object addIn, bool persistPosition)
        {
            AttachedAddIn = addIn;
        }

        public object AttachedAddIn { get; private set; }

        /// <summary>Detaches the form from the host (before it is disposed).</summary>
        public void DetachFromMicroStation()
        {
            AttachedAddIn = null;
        }

        /// <summary>Whether the host opens the form by itself when the add-in loads (the stand-in never does).</summary>
        public bool AutoOpen { get; set; }

        /// <summary>Whether the form may dock in the host's window.</summary>
        public bool NETDockable { get; set; }
    }
}
