// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.IAcSmEnumComponent, compiled into the part
// that names it (215, under Autodesk.AutoCAD.Interop): walks a sheet set's or subset's child components in order; Next gives null at the end.
namespace Autodesk.AutoCAD.Interop
{
    public interface IAcSmEnumComponent
    {
        IAcSmComponent Next();
        void Reset();
    }
}
