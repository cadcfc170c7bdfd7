// Stand-in for Autodesk.AutoCAD.ApplicationServices.DocumentExtension: a document's COM object (AcadDocument).
namespace Autodesk.AutoCAD.ApplicationServices
{
    public static class DocumentExtension
    {
        public static object GetAcadDocument(this Document document) => new Autodesk.AutoCAD.Interop.AcadDocument(document);
    }
}
