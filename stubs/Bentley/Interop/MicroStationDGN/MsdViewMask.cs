// Stand-in for the host's COM view mask (Bentley.Interop.MicroStationDGN.MsdViewMask): the views a transient shows in.
namespace Bentley.Interop.MicroStationDGN
{
    [System.Flags]
    public enum MsdViewMask : uint
    {
        msdViewNone = 0,
        msdView1 = 1,
        msdView2 = 2,
        msdView3 = 4,
        msdView4 = 8,
        msdView5 = 16,
        msdView6 = 32,
        msdView7 = 64,
        msdView8 = 128,
        msdViewAll = 255,
        msdViewMaskAll = 255,
    }
}
