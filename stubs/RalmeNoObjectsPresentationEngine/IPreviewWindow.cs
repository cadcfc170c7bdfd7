// Stand-in for the civil engine's preview window contract (Bentley.RalmeNo.Objects.IPreviewWindow; declared by no
// part), registered with 019's ObjectHandlerManager.RegisterPreviewWindow.
namespace Bentley.RalmeNo.Objects
{
    public interface IPreviewWindow
    {
        void DrawPreview(IPreviewable previewableObject);
        void RefreshPreview();
    }
}
