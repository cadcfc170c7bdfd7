// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.IAcSmEnumProperty, compiled into the part
// that names the library: walks a custom property bag; Next gives a null value at the end.
namespace ACSMCOMPONENTS24Lib
{
    public interface IAcSmEnumProperty
    {
        void Next(out string propName, out AcSmCustomPropertyValue ppValue);
        void Reset();
    }
}
