// Stand-in for Autodesk.AECC.Interop.Pipe.AeccPartSizeFilter (Civil pipe-network COM interop): one part size of a
// part family, by name.
namespace Autodesk.AECC.Interop.Pipe
{
    public class AeccPartSizeFilter
    {
        internal AeccPartSizeFilter(string name) { Name = name; }

        public string Name { get; }
    }
}
