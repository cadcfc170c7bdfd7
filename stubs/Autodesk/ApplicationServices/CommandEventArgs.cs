// Stand-in for Autodesk.AutoCAD.ApplicationServices.CommandEventArgs / CommandEventHandler: a command of a drawing.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public class CommandEventArgs : System.EventArgs
    {
        public CommandEventArgs(string globalCommandName) { GlobalCommandName = globalCommandName; }
        public string GlobalCommandName { get; }
    }

    public delegate void CommandEventHandler(object sender, CommandEventArgs e);
}
