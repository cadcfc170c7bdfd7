// Stand-in for Autodesk.AutoCAD.Windows.LineWeightDialog: the host's line-weight picker. The stand-in asks on the
// host's command line: millimetres (0.25), the weight's name (LineWeight025), BYLAYER, BYBLOCK or DEFAULT;
// Enter or *Cancel* cancels.
using System;
using System.Globalization;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using AutodeskHost;

namespace Autodesk.AutoCAD.Windows
{
    public class LineWeightDialog
    {
        public LineWeight LineWeight { get; set; } = LineWeight.ByLayer;
        public bool IncludeByBlockByLayer { get; set; } = true;

        public DialogResult ShowDialog()
        {
            while (true)
            {
                string answer = HostConsole.Prompt("Select Lineweight [mm/BYLAYER/BYBLOCK/DEFAULT] <cancel>: ");
                if (string.IsNullOrWhiteSpace(answer) || answer.Trim().Equals("*Cancel*", StringComparison.OrdinalIgnoreCase)) return DialogResult.Cancel;
                answer = answer.Trim();
                LineWeight lw;
                if (answer.Equals("DEFAULT", StringComparison.OrdinalIgnoreCase)) lw = LineWeight.ByLineWeightDefault;
                else if (double.TryParse(answer, NumberStyles.Float, CultureInfo.InvariantCulture, out double mm))
                    lw = (LineWeight)(int)Math.Round(mm * 100);
                else if (!Enum.TryParse(answer, true, out lw)) { HostConsole.WriteLine("Invalid lineweight."); continue; }
                if (!Enum.IsDefined(typeof(LineWeight), lw)) { HostConsole.WriteLine("Invalid lineweight."); continue; }
                // When ByLayer and ByBlock are not offered, this stub rejects them if typed and
                // prompts again, whereas AutoCAD's dialog does not list them.
                if (!IncludeByBlockByLayer && (lw == LineWeight.ByLayer || lw == LineWeight.ByBlock)) { HostConsole.WriteLine("ByLayer and ByBlock are not offered."); continue; }
                LineWeight = lw;
                return DialogResult.OK;
            }
        }
    }
}
