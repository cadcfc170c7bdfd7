// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.AcSmCustomPropertyValue, compiled into the
// part (215, under Autodesk.AutoCAD.Interop) that names the library: one custom property's flags (the part's PropertyFlags) and value. A value tied to
// a component of an open database changes only while that database is locked.
using AcSmHost;

namespace Autodesk.AutoCAD.Interop
{
    public class AcSmCustomPropertyValue
    {
        internal SmProperty Property;
        internal SmNode Owner;

        public AcSmCustomPropertyValue() { Property = new SmProperty(); }
        internal AcSmCustomPropertyValue(SmProperty property, SmNode owner) { Property = property; Owner = owner; }

        private void Changing() => Owner?.Database?.CheckLocked();

        public void InitNew(IAcSmComponent owner) => Owner = (owner as AcSmComponentNode)?.Node;
        public PropertyFlags GetFlags() => (PropertyFlags)Property.Flags;
        public void SetFlags(PropertyFlags flags) { Changing(); Property.Flags = (int)flags; }
        public object GetValue() => Property.Value;
        public void SetValue(object value) { Changing(); Property.Value = value; }
    }
}
