// Stand-in for the host's modifier key names (Bentley.DgnPlatformNET.ModifierKey) that a tool's
// OnModifierKeyTransition(wentDown, key) compares its key with (099_BraviLia's PlaceLabelPanel: the Ctrl key).
namespace Bentley.DgnPlatformNET
{
    public enum ModifierKey
    {
        None = 0,
        Shift = 1,
        Control = 2,
        Alt = 4,
    }
}
