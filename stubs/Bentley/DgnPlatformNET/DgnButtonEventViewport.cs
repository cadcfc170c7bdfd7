// Stand-in for the view of a button event (Bentley.DgnPlatformNET.DgnButtonEvent.Viewport): the stand-in host has one view,
// so every event is in it; an extension property so DgnButtonEvent itself is untouched.
namespace Bentley.DgnPlatformNET
{
    public static class DgnButtonEventViewport
    {
        extension(DgnButtonEvent buttonEvent)
        {
            public Viewport Viewport => Bentley.MstnPlatformNET.Session.GetActiveViewport();
        }
    }
}
