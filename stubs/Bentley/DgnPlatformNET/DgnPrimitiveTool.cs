// Stand-in for the host's primitive (placement) tool base (Bentley.DgnPlatformNET.DgnPrimitiveTool). It is an active tool
// like DgnElementSetTool, so the host key-ins "point absolute" and "reset" hand it data points and resets;
// OnReinitialize restarts it; ExitTool may be overridden.
namespace Bentley.DgnPlatformNET
{
    public abstract class DgnPrimitiveTool : DgnElementSetTool
    {
        protected DgnPrimitiveTool(int toolId, int prompt) { }

        public sealed override StatusInt OnElementModify(Elements.Element element)
        {
            return StatusInt.Success;
        }

        protected void OnReinitialize()
        {
            OnRestartTool();
        }

        protected new virtual void ExitTool()
        {
            base.ExitTool();
        }
    }
}
