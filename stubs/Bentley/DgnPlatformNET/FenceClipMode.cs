// Stand-in for the host's fence clip modes (Bentley.DgnPlatformNET.FenceClipMode), for 194_ORDGeotechnicalTools.
namespace Bentley.DgnPlatformNET
{
    public enum FenceClipMode
    {
        None = 0,
        Original = 1,
        Copy = 2,
    }
}
