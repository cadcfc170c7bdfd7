// Stand-in for Autodesk.AECC.Interop.Pipe.AeccDomainType (Civil pipe-network COM interop): whether a part family
// holds pipes or structures.
namespace Autodesk.AECC.Interop.Pipe
{
    public enum AeccDomainType
    {
        aeccDomPipe = 1,
        aeccDomStructure = 2,
    }
}
