// Stand-in for the host's tool box strip (Bentley.UI.Controls.WinForms.ToolBoxToolStrip): a tool strip whose default look is
// set in one overridable step when it is made.
using System.Windows.Forms;

namespace Bentley.UI.Controls.WinForms
{
    public class ToolBoxToolStrip : ToolStrip
    {
        public ToolBoxToolStrip()
        {
            SetDefaultPropertyValues();
        }

        protected virtual void SetDefaultPropertyValues()
        {
            GripStyle = ToolStripGripStyle.Hidden;
        }
    }
}
