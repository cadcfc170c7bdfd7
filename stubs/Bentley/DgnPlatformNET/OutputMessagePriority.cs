// Stand-in for the host's message priority (Bentley.DgnPlatformNET.OutputMessagePriority), named by 046_uStnQCInspector.
namespace Bentley.DgnPlatformNET
{
    public enum OutputMessagePriority
    {
        None = 0,
        Error = 10,
        Warning = 11,
        Info = 12,
        Debug = 13,
        Prompt = 14,
        Fatal = 17,
    }
}
