// Stand-in for Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventHandler: the handler of the document
// collection's events (created, became current, to be destroyed).
namespace Autodesk.AutoCAD.ApplicationServices
{
    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);
}
