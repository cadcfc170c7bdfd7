/*
 * Popup subclass whose constructor only forwards the hosted control.
 */
using System.Windows.Forms;


namespace Bentley.RalmeNo.UI.Controls
{
    internal class DropDownFormEx : Popup
    {
        public DropDownFormEx(Control control) : base(control)
        {
        }
    }
}
