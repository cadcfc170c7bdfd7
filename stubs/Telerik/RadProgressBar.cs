// Stand-in for Telerik's RadProgressBar (Telerik.Windows.Controls.RadProgressBar): a progress bar (value, range, indeterminate), here WPF's own ProgressBar.
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    public class RadProgressBar : ProgressBar
    {
    }
}
