// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.IAcSmSubset, compiled into the part (082)
// that names the library without declaring it (065 declares its own): a component holding sheets and subsets.
namespace ACSMCOMPONENTS24Lib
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
