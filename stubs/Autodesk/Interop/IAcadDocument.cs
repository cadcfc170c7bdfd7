// Stand-in for Autodesk.AutoCAD.Interop.IAcadDocument: the COM interface of a drawing (AcadDocument implements it).
namespace Autodesk.AutoCAD.Interop
{
    public interface IAcadDocument
    {
        string Name { get; }
        string FullName { get; }
        void SendCommand(string Command);
        void PostCommand(string Command);
    }
}
