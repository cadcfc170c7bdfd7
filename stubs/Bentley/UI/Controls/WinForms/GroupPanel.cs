// Stand-in for the host's grouped property panel (Bentley.UI.Controls.WinForms.GroupPanel): a panel whose layout is
// one of its presets.
using System.Windows.Forms;

namespace Bentley.UI.Controls.WinForms
{
    public class GroupPanel : Panel
    {
        public enum GroupLayoutPreset
        {
            OneColumn,
            TwoColumn,
            ThreeColumnShowEmptyStringListEditor,
        }

        public GroupLayoutPreset LayoutPreset { get; set; }
    }
}
