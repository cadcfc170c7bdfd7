// Stand-in for the host's property pane context menu contract (Bentley.ECObjects.UI.IECContextMenuProvider): what adds
// items to a pane's context menu.
namespace Bentley.ECObjects.UI
{
    public interface IECContextMenuProvider
    {
    }
}
