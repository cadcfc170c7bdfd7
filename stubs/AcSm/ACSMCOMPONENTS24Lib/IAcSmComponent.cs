// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.IAcSmComponent, compiled into the part
// that names the library: what every sheet-set component (database, sheet set, subset, sheet) answers.
namespace ACSMCOMPONENTS24Lib
{
    public interface IAcSmComponent
    {
        string GetTypeName();
        string GetName();
        void SetName(string name);
        string GetDesc();
        void SetDesc(string desc);
        AcSmCustomPropertyBag GetCustomPropertyBag();
        AcSmDatabase GetDatabase();
    }
}
