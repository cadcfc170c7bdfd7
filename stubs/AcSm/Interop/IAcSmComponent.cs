// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.IAcSmComponent, compiled into the part
// that names it (215, under Autodesk.AutoCAD.Interop): what every sheet-set component (database, sheet set, subset, sheet) answers.
namespace Autodesk.AutoCAD.Interop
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
