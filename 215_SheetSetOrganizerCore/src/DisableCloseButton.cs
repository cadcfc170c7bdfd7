using System.Windows.Forms;

namespace SheetSetOrganizerCore
{
    /// <summary>
    /// Takes the close button off a window that closes itself when its work is done (the busy window).
    /// </summary>
    public static class DisableCloseButton
    {
        public static void Disable(Form form)
        {
            if (form.ControlBox)
                form.ControlBox = false;
        }
    }
}
