// Test-side stand-in for WindowsFormsIntegration's ElementHost (see the .csproj): a plain WinForms control.
namespace System.Windows.Forms.Integration
{
    public class ElementHost : Control
    {
    }
}
