// Stand-in for Autodesk.AutoCAD.Interop.AcadApplicationClass, the host's COM application class that a program
// outside the host creates (new AcadApplicationClass()) to start the host. The stand-in has no COM server: it is the
// stand-in application of the host library loaded in this process.
namespace Autodesk.AutoCAD.Interop
{
    public class AcadApplicationClass : AcadApplication
    {
    }
}
