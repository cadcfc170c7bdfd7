// Stand-in for the C++ runtime's std::logic_error as the terrain module class points at it: an opaque native object.
namespace std
{
    public struct logic_error
    {
    }
}
