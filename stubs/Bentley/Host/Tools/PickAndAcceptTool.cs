// Stand-in for what the host's pick-and-accept commands (delete element, replace cells) have in common: the element a
// first data point picked, which a second accepts; a reset drops the pick, a second reset ends the command.
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.Host.Tools
{
    internal abstract class PickAndAcceptTool : DgnElementSetTool
    {
        protected ElementData picked;

        protected override bool OnResetButton(DgnButtonEvent ev)
        {
            if (picked != null)
                picked = null;
            else
                ExitTool();
            return true;
        }

        public override StatusInt OnElementModify(Element element)
        {
            return StatusInt.Success;
        }
    }
}
