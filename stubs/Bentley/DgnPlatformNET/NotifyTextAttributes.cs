// Stand-in for the host's message text attributes (Bentley.DgnPlatformNET.NotifyTextAttributes), named by 046_uStnQCInspector.
namespace Bentley.DgnPlatformNET
{
    public enum NotifyTextAttributes
    {
        SingleLine = 0,
        MultiLine = 1,
        Line1 = SingleLine,
    }
}
