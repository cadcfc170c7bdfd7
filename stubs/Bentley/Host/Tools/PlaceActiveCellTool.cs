// Stand-in for the host's place-cell command: each data point places the active cell (active scale and angle) in the
// active model; a reset ends it.
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.Host.Tools
{
    internal sealed class PlaceActiveCellTool : DgnElementSetTool
    {
        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            if (HostRuntime.ActiveModel == null) { HostRuntime.Print("No design file open"); return true; }
            if (string.IsNullOrEmpty(ActiveSettings.CellName)) { HostRuntime.Print("No active cell"); return true; }
            ModelData cell = Cells.Find(ActiveSettings.CellName);
            if (cell == null) return true;
            ElementData element = HostRuntime.ActiveModel.Add(Cells.Create(cell, ev.Point, ActiveSettings.Scale, ActiveSettings.Angle));
            HostRuntime.Print("Placed Cell " + element.Id + " " + cell.Name);
            return true;
        }

        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            ExitTool();
            return true;
        }

        public override StatusInt OnElementModify(Element element)
        {
            return StatusInt.Success;
        }
    }
}
