// Stand-in for the host's colour definition (Bentley.DgnPlatformNET.ColorDef), which parts name (as an alias) without
// calling anything of it.
namespace Bentley.DgnPlatformNET
{
    public class ColorDef
    {
    }
}
