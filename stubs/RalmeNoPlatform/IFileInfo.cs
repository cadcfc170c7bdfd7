// Stand-in for the civil engine's file contract (Bentley.RalmeNo.IFileInfo), which the CAD layer's design file derives
// from; it holds what the geometry model (009) reads of it: the active model's units of resolution per meter and per
// master unit.
namespace Bentley.RalmeNo
{
    public interface IFileInfo
    {
        double ActiveModelUORsPerMeter { get; }

        double ActiveModelUORsPerMasterUnit { get; }
    }
}
