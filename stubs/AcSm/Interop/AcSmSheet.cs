// Sheet-set stand-in (stubs/AcSm): the embedded interop type Autodesk.AutoCAD.Interop.AcSmSheet, compiled into the part (215, under Autodesk.AutoCAD.Interop) that names
// the library: a sheet's title, number, do-not-plot flag and layout (drawing file and layout name).
using AcSmHost;

namespace Autodesk.AutoCAD.Interop
{
    public class AcSmSheet : AcSmComponentNode, IAcSmComponent
    {
        public AcSmSheet() : base(new SmNode("AcSmSheet")) { }
        internal AcSmSheet(SmNode node) : base(node) { }

        public string GetTitle() => Node.Title;
        public void SetTitle(string title) { Changing(); Node.Title = title ?? ""; }
        public string GetNumber() => Node.Number;
        public void SetNumber(string number) { Changing(); Node.Number = number ?? ""; }
        public bool GetDoNotPlot() => Node.DoNotPlot;
        public void SetDoNotPlot(bool doNotPlot) { Changing(); Node.DoNotPlot = doNotPlot; }
        public AcSmAcDbLayoutReference GetLayout() => new AcSmAcDbLayoutReference(Node);

        public void SetLayout(AcSmAcDbLayoutReference layoutRef)
        {
            Changing();
            Node.LayoutFileName = layoutRef?.GetFileName() ?? "";
            Node.LayoutName = layoutRef?.GetName() ?? "";
        }
    }
}
