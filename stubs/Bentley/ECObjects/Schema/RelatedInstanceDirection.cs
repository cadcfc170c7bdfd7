// Stand-in for the host's direction along an EC relationship (Bentley.ECObjects.Schema.RelatedInstanceDirection): from
// source to target (forward) or back.
namespace Bentley.ECObjects.Schema
{
    public enum RelatedInstanceDirection
    {
        Forward = 1,
        Backward = 2,
        Reverse = Backward,
    }
}
