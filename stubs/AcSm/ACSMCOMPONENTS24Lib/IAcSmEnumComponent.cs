// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.IAcSmEnumComponent, compiled into the part
// that names the library: walks a sheet set's or subset's child components in order; Next gives null at the end.
namespace ACSMCOMPONENTS24Lib
{
    public interface IAcSmEnumComponent
    {
        IAcSmComponent Next();
        void Reset();
    }
}
