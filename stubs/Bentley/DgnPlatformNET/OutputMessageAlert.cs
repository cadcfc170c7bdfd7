// Stand-in for the host's message alert kind (Bentley.DgnPlatformNET.OutputMessageAlert), named by 046_uStnQCInspector.
namespace Bentley.DgnPlatformNET
{
    public enum OutputMessageAlert
    {
        None = 0,
        Dialog = 1,
        Balloon = 2,
    }
}
