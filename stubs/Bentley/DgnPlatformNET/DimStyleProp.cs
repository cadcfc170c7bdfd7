// Stand-in for the host's dimension style property names (Bentley.DgnPlatformNET.DimStyleProp): the one
// 197_PavementMarkingTool sets (the multi-line note's text rotation).
namespace Bentley.DgnPlatformNET
{
    public enum DimStyleProp
    {
        MLNote_TextRotation_INTEGER,
    }
}
