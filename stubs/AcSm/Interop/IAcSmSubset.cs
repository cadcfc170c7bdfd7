// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.IAcSmSubset, compiled into the part (215)
// that names it: a component holding sheets and subsets.
namespace Autodesk.AutoCAD.Interop
{
    public interface IAcSmSubset : IAcSmComponent
    {
        IAcSmFileReference GetNewSheetLocation();
        void SetNewSheetLocation(IAcSmFileReference pFileRef);
        AcSmAcDbLayoutReference GetDefDwtLayout();
        void SetPromptForDwt(bool askForDwt);
        IAcSmEnumComponent GetSheetEnumerator();
        AcSmSheet AddNewSheet(string name, string desc);
        void InsertComponent(IAcSmComponent newSheet, IAcSmComponent beforeComp);
        IAcSmSubset CreateSubset(string name, string desc);
        void RemoveSheet(AcSmSheet sheet);
    }
}
