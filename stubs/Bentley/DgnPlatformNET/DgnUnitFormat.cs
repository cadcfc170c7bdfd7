// Stand-in for the host's unit format of a distance (Bentley.DgnPlatformNET.DgnUnitFormat): master units, master and sub
// units, or sub units.
namespace Bentley.DgnPlatformNET
{
    public enum DgnUnitFormat
    {
        MU = 0,
        MUSU = 1,
        SU = 2,
    }
}
