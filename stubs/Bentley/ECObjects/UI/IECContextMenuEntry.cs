// Stand-in for the host's property pane context menu entry (Bentley.ECObjects.UI.IECContextMenuEntry): its text and what it
// does when chosen.
namespace Bentley.ECObjects.UI
{
    public interface IECContextMenuEntry
    {
        string Text { get; }

        void Execute();
    }
}
