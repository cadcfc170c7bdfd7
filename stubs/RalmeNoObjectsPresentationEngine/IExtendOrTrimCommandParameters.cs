// Stand-in for the parameters of the host's ExtendOrTrim command as the CAD layer hands them to a civil command handler
// (Bentley.RalmeNo.CadSystem.IExtendOrTrimCommandParameters; declared by no part): the projection mode the handler checks.
namespace Bentley.RalmeNo.CadSystem
{
    public interface IExtendOrTrimCommandParameters
    {
        ProjectMode ProjectMode { get; }
    }
}
