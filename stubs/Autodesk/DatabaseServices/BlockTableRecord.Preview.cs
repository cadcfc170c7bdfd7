// Stand-in for Autodesk.AutoCAD.DatabaseServices.BlockTableRecord (continued): the block's preview image. The
// stand-in keeps no thumbnails, so a block has none (null), as a block saved without one.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed partial class BlockTableRecord
    {
        [AutodeskHost.HostTransient]
        public System.Drawing.Bitmap PreviewIcon => null;
    }
}
