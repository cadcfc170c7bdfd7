// Stand-in for the host's dimension kinds (Bentley.DgnPlatformNET.DimensionType): the kinds the parts make.
namespace Bentley.DgnPlatformNET
{
    public enum DimensionType
    {
        SizeArrow = 1,
    }
}
