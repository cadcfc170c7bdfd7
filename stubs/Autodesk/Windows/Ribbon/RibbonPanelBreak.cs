// Stand-in for Autodesk.Windows.RibbonPanelBreak: the mark after which a panel's items go to its slide-out.
namespace Autodesk.Windows
{
    public class RibbonPanelBreak : RibbonItem
    {
    }
}
