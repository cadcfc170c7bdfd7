// Stand-in for Autodesk.Civil.DatabaseServices.AlignmentEntityCollection: the geometry entities of an alignment
// (the stand-in's alignment is one tangent from its start to its end; none when the two meet).
namespace Autodesk.Civil.DatabaseServices
{
    public class AlignmentEntityCollection
    {
        internal AlignmentEntityCollection(int count) { Count = count; }

        public int Count { get; }
    }
}
