// Stand-in for the host's base of the standard custom attributes kept as objects
// (Bentley.ECObjects.Standards.EncapsulatedECCustomAttribute<TContainer, TAttribute>), for 019: an attribute object that
// makes its populated custom attribute instance (DisplayOptions is one).
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Standards
{
    public abstract class EncapsulatedECCustomAttribute<TContainer, TAttribute>
        where TAttribute : EncapsulatedECCustomAttribute<TContainer, TAttribute>
    {
        public abstract IECInstance CreatePopulatedCustomAttributeInstance();
    }
}
