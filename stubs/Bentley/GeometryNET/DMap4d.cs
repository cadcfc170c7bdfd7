// Stand-in for the host geometry library's 4D map (Bentley.GeometryNET.DMap4d), a view's projection that engine
// code passes on to native code.
namespace Bentley.GeometryNET
{
    public struct DMap4d
    {
    }
}
