// Stand-in for Autodesk.AutoCAD.ApplicationServices.Document.CommandFailed: raised when a command fails. The
// stand-in's command line reports a failed command as cancelled (CommandCancelled), so this is not raised.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed partial class Document
    {
        public event CommandEventHandler CommandFailed;
    }
}
