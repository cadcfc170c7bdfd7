// Stand-in for Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs: the drawing a document
// collection event is about.
using System;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public class DocumentCollectionEventArgs : EventArgs
    {
        public DocumentCollectionEventArgs(Document document) { Document = document; }
        public Document Document { get; }
    }
}
