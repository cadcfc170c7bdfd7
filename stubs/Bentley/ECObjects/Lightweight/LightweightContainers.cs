// Stand-in helper of the host's lightweight values (Bentley.ECObjects.Lightweight): the caller's object and the instance
// behind a value container, found through the struct and array values that enclose a member.
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Lightweight
{
    internal static class LightweightContainers
    {
        internal static object InstanceDataOf(IECValueContainer container)
        {
            IECLightweightContainer lightweight = container as IECLightweightContainer;
            if (lightweight != null)
                return lightweight.InstanceData;
            IECPropertyValue enclosing = container as IECPropertyValue;
            return enclosing == null ? null : InstanceDataOf(enclosing.Container);
        }

        internal static IECInstance InstanceOf(IECValueContainer container)
        {
            IECInstance instance = container as IECInstance;
            if (instance != null)
                return instance;
            IECPropertyValue enclosing = container as IECPropertyValue;
            return enclosing == null ? null : enclosing.Instance;
        }
    }
}
