// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.IAcSmEnumProperty, compiled into the part
// that names it (215, under Autodesk.AutoCAD.Interop): walks a custom property bag; Next gives a null value at the end.
namespace Autodesk.AutoCAD.Interop
{
    public interface IAcSmEnumProperty
    {
        void Next(out string propName, out AcSmCustomPropertyValue ppValue);
        void Reset();
    }
}
