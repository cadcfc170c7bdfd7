// Stand-in for Autodesk.AutoCAD.DatabaseServices.BlockTableRecord (continued): how references may be scaled, and
// whether the block is dynamic (the stand-in has no dynamic-block parameters, so none is) or has a preview.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed partial class BlockTableRecord
    {
        public BlockScaling BlockScaling { get; set; } = BlockScaling.Any;
        [AutodeskHost.HostTransient]
        public bool IsDynamicBlock => false;
        [AutodeskHost.HostTransient]
        public bool HasPreviewIcon => PreviewIcon != null;
    }
}
