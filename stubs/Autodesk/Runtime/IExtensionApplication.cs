// Stand-in for Autodesk.AutoCAD.Runtime.IExtensionApplication: the plug-in's start (Initialize when loaded)
// and end (Terminate when the host quits).
namespace Autodesk.AutoCAD.Runtime
{
    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }
}
