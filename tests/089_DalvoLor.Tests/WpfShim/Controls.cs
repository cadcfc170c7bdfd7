// Test-side stand-ins for the WPF classes 089's WPF user control and window derive from or hold (see the .csproj), and
// 216_Signals' Program constructor and place panel (216's tests copy this beside them too).
namespace System.Windows
{
    public class Window { }
}

namespace System.Windows.Controls
{
    public class UserControl { }
    public class Button { }
    public class ComboBox { }
    public class Expander { }
    public class TextBox { }
    public class TreeView { }
    public class ListView { }
    public class StackPanel { }

    public class ListViewItem
    {
        public bool IsSelected { get; set; }
    }
}
