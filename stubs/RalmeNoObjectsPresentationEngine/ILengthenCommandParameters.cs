// Stand-in for the parameters of the host's Lengthen command as the CAD layer hands them to a civil command handler
// (Bentley.RalmeNo.CadSystem.ILengthenCommandParameters; declared by no part): the projection mode the handler checks.
namespace Bentley.RalmeNo.CadSystem
{
    public interface ILengthenCommandParameters
    {
        ProjectMode ProjectMode { get; }
    }
}
