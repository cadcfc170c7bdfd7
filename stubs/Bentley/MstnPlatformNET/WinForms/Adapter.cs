// Stand-in for the host's form base class (Bentley.MstnPlatformNET.WinForms.Adapter): a plain Windows form that can be
// attached to the host as a top-level window of an add-in, or shown in the host's tool settings window.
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

        /// <summary>Whether the host opens the form by itself when the add-in loads (the stand-in never does).</summary>
        public bool AutoOpen { get; set; }

        /// <summary>Whether the form may dock in the host's window.</summary>
        public bool NETDockable { get; set; }

        /// <summary>The form the host's tool settings window shows (one at a time).</summary>
        public static Adapter ToolSettings { get; private set; }

        /// <summary>Shows the form in the tool settings window, in place of the one shown before.</summary>
        public void AttachToToolSettings(AddIn addIn)
        {
            AttachedAddIn = addIn;
            if (ToolSettings != null && ToolSettings != this)
                ToolSettings.DetachFromMicroStation();
            ToolSettings = this;
            Show();
        }

        /// <summary>Takes the form off the host's windows and closes it.</summary>
        public void DetachFromMicroStation()
        {
            if (ToolSettings == this)
                ToolSettings = null;
            if (!IsDisposed)
                Close();
        }
    }
}
