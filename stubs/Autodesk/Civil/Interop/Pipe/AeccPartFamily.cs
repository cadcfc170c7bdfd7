// Stand-in for Autodesk.AECC.Interop.Pipe.AeccPartFamily (Civil pipe-network COM interop): a part family of a part
// list, of the pipe or the structure domain, with its part sizes (SizeFilters).
namespace Autodesk.AECC.Interop.Pipe
{
    public class AeccPartFamily
    {
        internal AeccPartFamily(string name, AeccDomainType domain, AeccPartSizeFilters sizeFilters)
        {
            Name = name;
            Domain = domain;
            SizeFilters = sizeFilters;
        }

        public string Name { get; }
        public AeccDomainType Domain { get; }
        public AeccPartSizeFilters SizeFilters { get; }
    }
}
