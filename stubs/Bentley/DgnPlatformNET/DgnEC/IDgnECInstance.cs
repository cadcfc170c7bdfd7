// Stand-in for the host's EC instance held in a design file (Bentley.DgnPlatformNET.DgnEC.IDgnECInstance).
using Bentley.ECObjects.Instance;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public interface IDgnECInstance : IECInstance
    {
    }
}
