// Stand-in for the host's lightweight value container (Bentley.ECObjects.Lightweight.IECLightweightContainer): a
// container whose values its property types read from and write to the caller's own object.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    public interface IECLightweightContainer : IECValueContainer
    {
        object InstanceData { get; }
    }
}
