// Stand-in for Autodesk.AutoCAD.DatabaseServices.BlockScaling: whether a block's references scale freely or uniformly.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum BlockScaling
    {
        Any = 0,
        Uniform = 1
    }
}
