// Stand-in for the C++ runtime's std::exception as the terrain module class points at it: an opaque native object.
namespace std
{
    public struct exception
    {
    }
}
