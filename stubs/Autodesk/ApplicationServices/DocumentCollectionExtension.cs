// Stand-in for Autodesk.AutoCAD.ApplicationServices.DocumentCollectionExtension: opening a drawing as a document
// (the collection's own Open).
namespace Autodesk.AutoCAD.ApplicationServices
{
    public static class DocumentCollectionExtension
    {
        public static Document Open(this DocumentCollection collection, string fileName, bool forReadOnly) => collection.Open(fileName, forReadOnly);
    }
}
