// Stand-in for the host's delete-element command: a data point picks the element, a second accepts and deletes it;
// a reset drops the pick, a second reset ends the command.
using Bentley.DgnPlatformNET;

namespace Bentley.Host.Tools
{
    internal sealed class DeleteElementTool : PickAndAcceptTool
    {
        protected override bool OnDataButton(DgnButtonEvent ev)
        {
            if (picked == null)
            {
                picked = Locate.Nearest(ev.Point);
                HostRuntime.Print(picked == null ? "Element not found" : "Element " + picked.Id + " picked");
                return true;
            }
            picked.Model.Elements.Remove(picked);
            HostRuntime.Print("Deleted " + picked.Type + " " + picked.Id);
            picked = null;
            return true;
        }
    }
}
