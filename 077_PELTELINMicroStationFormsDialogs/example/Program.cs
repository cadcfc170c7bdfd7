// Example: ColorPickerExample <design file> <colour index>: opens the design file through the host stand-in, then the
// colour picker on that colour, and prints the colour picked with OK (or that it was cancelled).
using System;
using System.Windows.Forms;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using PELTELIN.MicroStation.Forms.Dialogs;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        Ustation.Ustation.Run("file open \"" + args[0] + "\"");
        ColorPicker picker = new ColorPicker(new ElementColor(uint.Parse(args[1]), Session.Instance.GetActiveDgnModel()));
        picker.ShowDialog();
        Console.WriteLine(picker.dlgResult == DialogResult.OK ? "Picked colour " + picker.returnColor.Index : "Cancelled");
    }
}
