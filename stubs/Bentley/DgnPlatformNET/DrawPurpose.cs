// Stand-in for the host's drawing purposes (Bentley.DgnPlatformNET.DrawPurpose) that tools draw previews for.
namespace Bentley.DgnPlatformNET
{
    public enum DrawPurpose
    {
        NotSpecified = 0,
        Dynamics = 1,
        /// <summary>A transient redrawn as it changes (099's copy preview).</summary>
        TransientChanged = 3,
        OverlayViewSet = 2,
    }
}
