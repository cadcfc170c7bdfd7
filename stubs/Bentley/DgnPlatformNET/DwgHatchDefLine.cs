// Stand-in for the host's hatch definition line (Bentley.DgnPlatformNET.DwgHatchDefLine), a parameter type of
// AddPattern; the parts pass none.
namespace Bentley.DgnPlatformNET
{
    public struct DwgHatchDefLine
    {
    }
}
