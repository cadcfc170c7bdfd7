// Stand-in for the host's namespace Bentley.Windowing.WindowsFormsIntegration, which 216_Signals' WPF controls import without
// calling anything in it; this type only makes the namespace exist.
namespace Bentley.Windowing.WindowsFormsIntegration
{
    public static class WindowsFormsIntegrationNamespace
    {
    }
}
