// Stand-in for the host's named group member flags (Bentley.DgnPlatformNET.NamedGroupMemberFlags): the defaults.
namespace Bentley.DgnPlatformNET
{
    public class NamedGroupMemberFlags
    {
    }
}
