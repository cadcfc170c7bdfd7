// Stand-in for the host's change notices on an EC instance (IECInstance.OnECPropertyValueChanged/OnECArrayCountChanged in
// Bentley.ECObjects.Instance), given as extensions so the stand-in's instance classes need no new member: a lightweight
// instance tells its listeners; other instances keep no listeners.
using Bentley.ECObjects.Lightweight;

namespace Bentley.ECObjects.Instance
{
    public static class ECInstanceNotifications
    {
        public static void OnECPropertyValueChanged(this IECInstance instance, IECPropertyValue propertyValue)
        {
            LightweightInstance lightweight = instance as LightweightInstance;
            if (lightweight != null)
                lightweight.OnECPropertyValueChanged(propertyValue);
        }

        public static void OnECArrayCountChanged(this IECInstance instance, IECArrayValue arrayValue)
        {
            LightweightInstance lightweight = instance as LightweightInstance;
            if (lightweight != null)
                lightweight.OnECArrayCountChanged(arrayValue);
        }
    }
}
