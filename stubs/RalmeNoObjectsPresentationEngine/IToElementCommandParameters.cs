// Stand-in for the parameters of the host's ToElement command as the CAD layer hands them to a civil command handler
// (Bentley.RalmeNo.CadSystem.IToElementCommandParameters; declared by no part): the projection mode the handler checks.
namespace Bentley.RalmeNo.CadSystem
{
    public interface IToElementCommandParameters
    {
        ProjectMode ProjectMode { get; }
    }
}
