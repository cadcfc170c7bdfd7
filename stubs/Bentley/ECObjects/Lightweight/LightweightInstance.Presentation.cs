// Stand-in for more of the host's lightweight instance (Bentley.ECObjects.Lightweight.LightweightInstance), for 019's
// presentation instances: made over a class and the caller's data, a named value container whose property values
// enumerate in the class's order, and its relationships (overridable; by default kept in memory beside the instance).
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Lightweight
{
    public abstract partial class LightweightInstance : IEnumerable<IECPropertyValue>, IECNamedValueContainer
    {
        protected LightweightInstance()
        {
        }

        protected LightweightInstance(LightweightClass lwClass, object instanceData)
        {
            ClassDefinition = lwClass;
            InstanceData = instanceData;
        }

        public virtual IECRelationshipInstanceCollection GetRelationshipInstances()
        {
            return ECInstanceRelationshipMembers.GetOwnRelationshipInstances(this);
        }

        public IEnumerator<IECPropertyValue> GetEnumerator()
        {
            foreach (IECProperty property in ClassDefinition.Properties(true))
                yield return GetPropertyValue(property.Name);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
