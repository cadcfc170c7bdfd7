// Stand-in for the civil engine's Bentley.RalmeNo.Dgn.CifNamedBoundaryType (declared in no part): the kind of named
// boundary an annotation group targets, as the engine reports it to the SDK facade (010).
namespace Bentley.RalmeNo.Dgn
{
    public enum CifNamedBoundaryType
    {
        Plan = 0,
        Profile = 1,
        XSection = 2,
    }
}
