// Stand-in for Autodesk.AutoCAD.EditorInput.PointMonitorEventHandler: the handler of Editor.PointMonitor.
namespace Autodesk.AutoCAD.EditorInput
{
    public delegate void PointMonitorEventHandler(object sender, PointMonitorEventArgs e);
}
