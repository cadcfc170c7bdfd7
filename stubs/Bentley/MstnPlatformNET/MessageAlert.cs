// Stand-in for the host's message-centre alert kinds (Bentley.MstnPlatformNET.MessageAlert).
namespace Bentley.MstnPlatformNET
{
    public enum MessageAlert
    {
        None,
        Dialog,
        Balloon,
    }
}
