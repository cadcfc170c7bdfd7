/*
 * Numbers the pay item groups. Invalid is -1, and Last shares the value 4 with HighwayLighting.
 */
namespace Signals
{
    public enum PayItemGroup
    {
        Invalid = -1,
        Signalization = 0,
        Signing = 1,
        PavementMarking = 2,
        ITS = 3,
        HighwayLighting = 4,
        Last = 4,
    }
}
