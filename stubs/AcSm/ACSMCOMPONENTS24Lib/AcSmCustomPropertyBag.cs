// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.AcSmCustomPropertyBag, compiled into the
// part that names the library: a component's custom properties by name, in the order they were first set.
using AcSmHost;

namespace ACSMCOMPONENTS24Lib
{
    public class AcSmCustomPropertyBag
    {
        private readonly SmNode owner;

        internal AcSmCustomPropertyBag(SmNode owner) { this.owner = owner; }

        public IAcSmEnumProperty GetPropertyEnumerator() => new PropertyEnumerator(owner);

        public AcSmCustomPropertyValue GetProperty(string name)
        {
            var p = owner.GetProperty(name);
            return p == null ? null : new AcSmCustomPropertyValue(p, owner);
        }

        public void SetProperty(string name, AcSmCustomPropertyValue value)
        {
            owner.Database?.CheckLocked();
            value.Owner = owner;
            owner.SetProperty(name, value.Property);
        }
    }
}
