// Stand-in for the host's snap component mode (Bentley.DgnPlatformNET.AccuSnap.SetComponentMode, ComponentMode), for
// 197_PavementMarkingTool's stripe pick: the stand-in has no cursor, so the mode is kept only.
namespace Bentley.DgnPlatformNET
{
    public static partial class AccuSnap
    {
        public static ComponentMode ComponentMode { get; private set; }

        public static void SetComponentMode(ComponentMode mode)
        {
            ComponentMode = mode;
        }
    }

    public enum ComponentMode
    {
        Normal,
        NormalChild,
    }
}
