// Stand-in for the host's replace-cells command: a data point picks a cell, a second accepts and replaces it by the
// active cell, or, with no active cell, by the library's cell of its own name (keeping origin, scale and angle); a
// reset drops the pick, a second reset ends the command.
using Bentley.DgnPlatformNET;

namespace Bentley.Host.Tools
{
    internal sealed class ReplaceCellsTool : PickAndAcceptTool
    {
        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            if (picked == null)
            {
                ElementData located = Locate.Nearest(ev.Point);
                picked = located != null && located.Type == "Cell" ? located : null;
                HostRuntime.Print(picked == null ? "Cell not found" : "Cell " + picked.Id + " " + picked.Values["name"] + " picked");
                return true;
            }
            string name = string.IsNullOrEmpty(ActiveSettings.CellName) ? picked.Values["name"] : ActiveSettings.CellName;
            ModelData cell = Cells.Find(name);
            if (cell != null)
            {
                string old = picked.Values["name"];
                Cells.Replace(picked, cell);
                HostRuntime.Print("Replaced cell " + picked.Id + " " + old + " by " + cell.Name);
            }
            picked = null;
            return true;
        }
    }
}
