// Stand-in for the host's session object that engine code is handed (Bentley.DgnPlatformNET.DgnHost); the stand-in's
// state lives in Bentley.Host.HostRuntime, so it holds nothing.
namespace Bentley.DgnPlatformNET
{
    public partial class DgnHost
    {
    }
}
