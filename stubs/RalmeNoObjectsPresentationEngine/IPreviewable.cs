// Stand-in for the civil engine's previewable marker (Bentley.RalmeNo.Objects.IPreviewable; declared by no part): an
// object a preview window can draw (019 only passes it on).
namespace Bentley.RalmeNo.Objects
{
    public interface IPreviewable
    {
    }
}
