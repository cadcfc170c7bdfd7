// Stand-in for Autodesk.AutoCAD.Windows.StateEventIndex: the states a palette set reports.
namespace Autodesk.AutoCAD.Windows
{
    public enum StateEventIndex
    {
        Hide = 0,
        Show = 1,
        ThemeChange = 2,
    }
}
