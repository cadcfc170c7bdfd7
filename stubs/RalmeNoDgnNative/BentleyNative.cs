// Stand-in for the native Bentley:: geometry and attribute objects that 005_BentleyRalmeNoDgn points at: opaque native
// objects.
namespace Bentley
{
    public struct Transform
    {
    }

    public struct XAttributeCrcListBase
    {
    }

    public struct XAttributeCrcList
    {
    }
}
