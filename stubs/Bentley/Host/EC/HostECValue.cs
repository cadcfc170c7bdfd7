// Stand-in for what the host's EC value implementations (array, primitive and struct values) have in common: the
// instance and property they belong to, their place in it and the values they hold.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.Host.EC
{
    public abstract class HostECValue
    {
        private protected HostECValue(IECInstance instance, IECProperty property)
        {
            Instance = instance;
            Property = property;
        }

        public IECProperty Property { get; }
        public IECInstance Instance { get; }

        public IECValueContainer Container
        {
            get { return Instance; }
        }

        public int ArrayIndex
        {
            get { return -1; }
        }

        public ECValueList ContainedValues
        {
            get { return ECValueList.Of((IECPropertyValue)this); }
        }

        public virtual string AccessString
        {
            get { return Property.Name; }
        }
    }
}
