// Stand-in for the host's EC data manager (Bentley.DgnPlatformNET.DgnEC.DgnECManager). The parts so far only import the
// namespace; members are added as parts call them.
namespace Bentley.DgnPlatformNET.DgnEC
{
    public sealed class DgnECManager
    {
        private DgnECManager() { }
    }
}
