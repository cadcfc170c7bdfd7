// Stand-in for Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventHandler.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public delegate void SystemVariableChangedEventHandler(object sender, SystemVariableChangedEventArgs e);
}
