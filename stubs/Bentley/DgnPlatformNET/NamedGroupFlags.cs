// Stand-in for the host's named group flags (Bentley.DgnPlatformNET.NamedGroupFlags): the defaults.
namespace Bentley.DgnPlatformNET
{
    public class NamedGroupFlags
    {
    }
}
