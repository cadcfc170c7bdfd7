// Stand-in for the host's kind of a loaded application (Bentley.MstnPlatformNET.MdlApplicationType): the stand-in
// loads every add-in as an application (mdl load), never as a package.
namespace Bentley.MstnPlatformNET
{
    public enum MdlApplicationType
    {
        Application = 0,
        Package = 1,
        DgnDisplay = 2,
    }
}
