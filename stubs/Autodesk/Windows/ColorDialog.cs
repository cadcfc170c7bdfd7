// Stand-in for Autodesk.AutoCAD.Windows.ColorDialog: the host's colour picker. The stand-in asks on the host's
// command line: an index 1-255, "r,g,b", BYLAYER or BYBLOCK; Enter or *Cancel* cancels.
using System.Windows.Forms;
using Autodesk.AutoCAD.Colors;
using AutodeskHost;

namespace Autodesk.AutoCAD.Windows
{
    public class ColorDialog
    {
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        public bool IncludeByBlockByLayer { get; set; } = true;

        public DialogResult ShowDialog()
        {
            while (true)
            {
                string answer = HostConsole.Prompt("Select Color [index 1-255/r,g,b" + (IncludeByBlockByLayer ? "/BYLAYER/BYBLOCK" : "") + "] <cancel>: ");
                if (string.IsNullOrWhiteSpace(answer) || answer.Trim().Equals("*Cancel*", System.StringComparison.OrdinalIgnoreCase)) return DialogResult.Cancel;
                try
                {
                    var c = Color.Parse(answer);
                    // When ByLayer and ByBlock are not offered, this stub rejects them if typed
                    // and asks again, whereas AutoCAD's dialog leaves their buttons out.
                    if (!IncludeByBlockByLayer && (c.IsByLayer || c.IsByBlock)) { HostConsole.WriteLine("ByLayer and ByBlock are not offered."); continue; }
                    if (c.IsByAci && (c.ColorIndex < 1 || c.ColorIndex > 255)) { HostConsole.WriteLine("Index must be 1 to 255."); continue; }
                    Color = c;
                    return DialogResult.OK;
                }
                catch (System.Exception) { HostConsole.WriteLine("Invalid color."); }
            }
        }
    }
}
