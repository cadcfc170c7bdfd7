// Stand-in for the host's drawing aid (Bentley.DgnPlatformNET.AccuDraw; 216_Signals' mast-arm tool sets its context when
// installed): the context flags last set are kept; the stand-in has no cursor or compass to show them.
namespace Bentley.DgnPlatformNET
{
    public static class AccuDraw
    {
        internal static AccuDrawFlags Context { get; private set; }

        public static StatusInt SetContext(AccuDrawFlags flags)
        {
            Context = flags;
            return StatusInt.Success;
        }
    }
}
