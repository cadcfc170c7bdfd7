// Example: SignsAdminCommonExample <design file> <cell library> <cell>: opens the design file through the host stand-in,
// names a panel after a definition whose block is that cell, and prints its block and the text fields its cell holds.
using System;
using System.IO;
using Bentley.MstnPlatformNET.InteropServices;
using SignsAdminCommon;

static class Program
{
    static void Main(string[] args)
    {
        Ustation.Ustation.Run("file open \"" + args[0] + "\"");
        ApplicationSettings settings = new ApplicationSettings();
        settings.panelDefs.Add(new PanelDef { App = "Regulatory", ClassName = "R", ClassLibrary = Path.GetFileName(args[1]), PanelName = args[2], PanelBlock = args[2] });
        SignDefaultProperties defaults = new SignDefaultProperties { userPanelBlockFolder = Path.GetDirectoryName(Path.GetFullPath(args[1])) + Path.DirectorySeparatorChar };
        SignPanel panel = new SignPanel(new AppLogger("signs.log", "SignsAdminExample"), settings, Utilities.ComApp, defaults) { Application = "Regulatory", PanelClass = "R" };
        panel.PanelName = args[2];
        Console.WriteLine("Panel " + panel.PanelName + ": block " + panel.BlockName + ", fields used " + string.Join(" ", panel.FieldsUsed));
    }
}
