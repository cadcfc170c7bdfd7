// Stand-in for the host's snap settings (Bentley.DgnPlatformNET.AccuSnap): the stand-in has no cursor, so the flag is kept only.
namespace Bentley.DgnPlatformNET
{
    public static partial class AccuSnap
    {
        public static bool SnapEnabled { get; set; }

        /// <summary>Whether snapping also locates elements (kept only).</summary>
        public static bool LocateEnabled { get; set; }
    }
}
