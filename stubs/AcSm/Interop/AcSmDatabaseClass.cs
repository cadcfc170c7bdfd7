// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.AcSmDatabaseClass (the database's coclass),
// compiled into the part (215) that names it.
namespace Autodesk.AutoCAD.Interop
{
    public class AcSmDatabaseClass : AcSmDatabase
    {
    }
}
