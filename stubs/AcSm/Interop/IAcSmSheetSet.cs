// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.IAcSmSheetSet, compiled into the part (215)
// that names it: the root component of a sheet-set database.
namespace Autodesk.AutoCAD.Interop
{
    public interface IAcSmSheetSet : IAcSmSubset
    {
        void SetDefDwtLayout(AcSmAcDbLayoutReference pLayoutRef);
    }
}
