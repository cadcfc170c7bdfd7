// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.AcSmAcDbLayoutReference, compiled into the
// part that names the library: a layout of a drawing file (a sheet's layout, a default template layout).
// A sheet's own reference writes through to the sheet.
using AcSmHost;

namespace ACSMCOMPONENTS24Lib
{
    public class AcSmAcDbLayoutReference : IAcSmFileReference
    {
        private readonly SmNode sheet;
        internal string FileName = "";
        internal string Name = "";

        public AcSmAcDbLayoutReference() { }
        internal AcSmAcDbLayoutReference(SmNode sheet) { this.sheet = sheet; FileName = sheet.LayoutFileName; Name = sheet.LayoutName; }

        /// <summary>Makes the reference a new one of the owning component (the stand-in keeps no owner: ImportSheet ties it to a sheet).</summary>
        public void InitNew(object pOwner) { }

        public string GetFileName() => FileName;
        public void SetFileName(string fileName)
        {
            sheet?.Database?.CheckLocked();
            FileName = fileName ?? "";
            if (sheet != null) sheet.LayoutFileName = FileName;
        }

        public string GetName() => Name;
        public void SetName(string name)
        {
            sheet?.Database?.CheckLocked();
            Name = name ?? "";
            if (sheet != null) sheet.LayoutName = Name;
        }
    }
}
