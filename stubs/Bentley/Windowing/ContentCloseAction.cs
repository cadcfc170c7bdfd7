// Stand-in for what the host does when a docked window is closed (Bentley.Windowing.ContentCloseAction).
namespace Bentley.Windowing
{
    public enum ContentCloseAction
    {
        Dispose = 0,
        Cancel = 1,
        Hide = 2,
    }
}
