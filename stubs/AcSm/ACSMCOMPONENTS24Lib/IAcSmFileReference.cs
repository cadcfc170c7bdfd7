// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.IAcSmFileReference, compiled into the part
// that names the library: a file a component refers to (a new-sheet location, a layout's drawing).
namespace ACSMCOMPONENTS24Lib
{
    public interface IAcSmFileReference
    {
        string GetFileName();
        void SetFileName(string fileName);
    }
}
