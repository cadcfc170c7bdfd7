// Stand-in for Autodesk.Windows.RibbonItemSize: standard or large ribbon items.
namespace Autodesk.Windows
{
    public enum RibbonItemSize
    {
        Standard = 0,
        Large = 1,
    }
}
