// Stand-in for Autodesk.AutoCAD.ApplicationServices.DocumentLock: a document lock (the stand-in has one command
// at a time, so nothing competes for it).
using System;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class DocumentLock : IDisposable
    {
        internal DocumentLock() { }
        public void Dispose() { }
    }
}
