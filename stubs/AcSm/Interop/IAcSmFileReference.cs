// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.IAcSmFileReference, compiled into the part
// that names it (215, under Autodesk.AutoCAD.Interop): a file a component refers to (a new-sheet location, a layout's drawing).
namespace Autodesk.AutoCAD.Interop
{
    public interface IAcSmFileReference
    {
        string GetFileName();
        void SetFileName(string fileName);
    }
}
