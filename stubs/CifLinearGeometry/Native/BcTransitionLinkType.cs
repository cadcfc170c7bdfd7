// Stand-in for the civil engine's native transition link kind (Bentley.Cif.LinearGeometry.BcTransitionLinkType); the
// managed TransitionLinkType is cast to and from it by value.
namespace Bentley.Cif.LinearGeometry
{
    public enum BcTransitionLinkType
    {
        None = 0,
    }
}
