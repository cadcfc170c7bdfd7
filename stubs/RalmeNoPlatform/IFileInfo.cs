// Stand-in for the civil engine's file contract (Bentley.RalmeNo.IFileInfo), which the CAD layer's design file derives
// from; the parts call none of its members, so it holds none.
namespace Bentley.RalmeNo
{
    public interface IFileInfo
    {
    }
}
