// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.AcSmFileReference, compiled into the part that
// names the library: a component's new-sheet location (a folder or file name).
using AcSmHost;

namespace Autodesk.AutoCAD.Interop
{
    public class AcSmFileReference : IAcSmFileReference
    {
        internal string FileName = "";

        public string GetFileName() => FileName;
        public void SetFileName(string fileName) => FileName = fileName ?? "";
    }
}
