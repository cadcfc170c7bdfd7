// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.AcSmCustomPropertyBag, compiled into the
// part (215, under Autodesk.AutoCAD.Interop) that names the library: a component's custom properties by name, in the order they were first set.
using AcSmHost;

namespace Autodesk.AutoCAD.Interop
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
