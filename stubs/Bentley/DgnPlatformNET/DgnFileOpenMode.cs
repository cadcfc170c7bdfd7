// Stand-in for the host's design file open modes (Bentley.DgnPlatformNET.DgnFileOpenMode).
namespace Bentley.DgnPlatformNET
{
    public enum DgnFileOpenMode
    {
        ReadOnly,
        ReadWrite,
        PreferablyReadWrite,
    }
}
