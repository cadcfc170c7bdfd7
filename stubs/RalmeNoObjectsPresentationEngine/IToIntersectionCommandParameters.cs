// Stand-in for the parameters of the host's ToIntersection command as the CAD layer hands them to a civil command handler
// (Bentley.RalmeNo.CadSystem.IToIntersectionCommandParameters; declared by no part): the projection mode the handler checks.
namespace Bentley.RalmeNo.CadSystem
{
    public interface IToIntersectionCommandParameters
    {
        ProjectMode ProjectMode { get; }
    }
}
