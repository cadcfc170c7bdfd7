// Stand-in for Autodesk.AutoCAD.Runtime.RXObject: the runtime class lookup of the host's objects.
namespace Autodesk.AutoCAD.Runtime
{
    public abstract class RXObject
    {
        public static RXClass GetClass(System.Type type) => RXClass.GetClass(type);
    }
}
