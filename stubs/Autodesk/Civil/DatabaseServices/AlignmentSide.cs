// Stand-in for Autodesk.Civil.DatabaseServices.AlignmentSide: which side of an alignment a search looks at.
// The values are the parts' own side numbers (0 right, 1 left, 2 both), which they pass in its place.
namespace Autodesk.Civil.DatabaseServices
{
    public enum AlignmentSide
    {
        Right = 0,
        Left = 1,
        Both = 2,
    }
}
