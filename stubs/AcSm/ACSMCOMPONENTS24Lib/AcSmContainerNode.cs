// Sheet-set stand-in (stubs/AcSm): the embedded interop type classes' part shared by the sheet set and its subsets, compiled into the
// part that names the library: the new-sheet location, default template layout, and the child sheets and subsets
// (added at the end, moved before another by InsertComponent).
using AcSmHost;

namespace ACSMCOMPONENTS24Lib
{
    public abstract class AcSmContainerNode : AcSmComponentNode
    {
        internal AcSmContainerNode(SmNode node) : base(node) { }

        public IAcSmFileReference GetNewSheetLocation() => new AcSmFileReference { FileName = Node.NewSheetLocation };
        public void SetNewSheetLocation(IAcSmFileReference pFileRef) { Changing(); Node.NewSheetLocation = pFileRef?.GetFileName() ?? ""; }

        public AcSmAcDbLayoutReference GetDefDwtLayout() => new AcSmAcDbLayoutReference { FileName = Node.DwtFileName, Name = Node.DwtLayoutName };
        public void SetDefDwtLayout(AcSmAcDbLayoutReference pLayoutRef)
        {
            Changing();
            Node.DwtFileName = pLayoutRef?.GetFileName() ?? "";
            Node.DwtLayoutName = pLayoutRef?.GetName() ?? "";
        }

        public bool GetPromptForDwt() => Node.PromptForDwt;
        public void SetPromptForDwt(bool askForDwt) { Changing(); Node.PromptForDwt = askForDwt; }

        public IAcSmEnumComponent GetSheetEnumerator() => new ComponentEnumerator(Node);

        public AcSmSheet AddNewSheet(string name, string desc)
        {
            Changing();
            var sheet = new SmNode("AcSmSheet") { Name = name ?? "", Desc = desc ?? "" };
            Node.Insert(sheet, null);
            return new AcSmSheet(sheet);
        }

        /// <summary>A new sheet of this component for a drawing's layout (named after the layout); inserting it again moves it.</summary>
        public AcSmSheet ImportSheet(AcSmAcDbLayoutReference pLayoutRef)
        {
            Changing();
            var sheet = new SmNode("AcSmSheet") { Name = pLayoutRef?.GetName() ?? "", LayoutFileName = pLayoutRef?.GetFileName() ?? "", LayoutName = pLayoutRef?.GetName() ?? "" };
            Node.Insert(sheet, null);
            return new AcSmSheet(sheet);
        }

        public void InsertComponent(IAcSmComponent newSheet, IAcSmComponent beforeComp)
        {
            Changing();
            var node = (newSheet as AcSmComponentNode)?.Node;
            if (node == null) throw new System.Runtime.InteropServices.COMException("No component to insert", unchecked((int)0x80070057));
            Node.Insert(node, (beforeComp as AcSmComponentNode)?.Node);
        }

        public IAcSmSubset CreateSubset(string name, string desc)
        {
            Changing();
            var subset = new SmNode("AcSmSubset") { Name = name ?? "", Desc = desc ?? "" };
            Node.Insert(subset, null);
            return new AcSmSubset(subset);
        }

        public void RemoveSheet(AcSmSheet sheet)
        {
            Changing();
            if (sheet == null || !Node.Children.Remove(sheet.Node))
                throw new System.Runtime.InteropServices.COMException("The sheet is not in this subset", unchecked((int)0x80070057));
            sheet.Node.Parent = null;
        }
    }
}
