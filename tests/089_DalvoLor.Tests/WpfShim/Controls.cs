// Test-side stand-ins for the WPF classes 089's WPF user control and window derive from or hold (see the .csproj).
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
}
