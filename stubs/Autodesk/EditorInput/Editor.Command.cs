// Stand-in for Autodesk.AutoCAD.EditorInput.Editor.Command: runs a command with its answers at once, in this drawing,
// through the running program's command line (AutodeskHost.HostCommandLine); each argument is one word of the line.
using System;
using System.Globalization;
using System.Linq;
using AutodeskHost;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        public void Command(params object[] parameter)
        {
            if (HostCommandLine.Run == null)
                throw new InvalidOperationException("No command line runs the host");
            ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument = Document;
            HostCommandLine.Run(string.Join(" ", parameter.Select(p => Convert.ToString(p, CultureInfo.InvariantCulture))));
        }
    }
}
