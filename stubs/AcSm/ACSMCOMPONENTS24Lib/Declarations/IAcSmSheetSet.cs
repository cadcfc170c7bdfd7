// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.IAcSmSheetSet, compiled into the part (082)
// that names the library without declaring it (065 declares its own): the root component of a sheet-set database.
namespace ACSMCOMPONENTS24Lib
{
    public interface IAcSmSheetSet : IAcSmSubset
    {
        void SetDefDwtLayout(AcSmAcDbLayoutReference pLayoutRef);
    }
}
