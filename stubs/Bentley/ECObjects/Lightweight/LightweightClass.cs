// Stand-in for the host's lightweight class (Bentley.ECObjects.Lightweight.LightweightClass): an EC class whose
// instances keep no values of their own but read and write an object of the caller's through its properties' types.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.Host.EC;

namespace Bentley.ECObjects.Lightweight
{
    public partial class LightweightClass : ECClass
    {
        public LightweightClass(string name)
            : base(name)
        {
        }

        /// <summary>A class whose instances are struct values (isStruct) or whole instances.</summary>
        public LightweightClass(string name, bool isStruct)
            : base(name)
        {
            IsStruct = isStruct;
        }

        public LightweightClass(string name, IECClass baseClass)
            : this(name, baseClass, false)
        {
        }

        public LightweightClass(string name, IECClass baseClass, bool isStruct)
            : this(name, isStruct)
        {
            if (baseClass != null)
                AddBaseClass(baseClass);
        }

        /// <summary>True when no class may derive from this one.</summary>
        public bool IsFinal { get; set; }

        /// <summary>An instance over the given object.</summary>
        public virtual IECInstance CreateInstance(object instanceData)
        {
            return new HostLightweightInstance(this, instanceData);
        }
    }
}
