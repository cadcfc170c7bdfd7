/*
 * Declares a contract with a fixed GUID for writing a message to a document editor window, with an
 * optional pause.
 */
namespace PELTELIN.CADD.Civil3D
{
    using System;
    using System.Runtime.InteropServices;
    

    [Guid("BEE5FB62-F4DA-466F-8A63-7EDB8F846C1F")]
    public interface IDocumentEditorManager
    {
        void WriteToDocumentEditorWindow(string messageStr, bool pause);
    }
}
