// Test-side stand-ins for the WPF controls 216's Program constructor and place panel name (see
// PresentationFramework.csproj): classes to load the types that hold them, drawing nothing.
namespace System.Windows.Controls
{
    public class ListViewItem
    {
        public bool IsSelected { get; set; }
    }

    public class UserControl { }
    public class ComboBox { }
    public class Expander { }
    public class ListView { }
    public class StackPanel { }
    public class TextBox { }
}
