// Stand-in for the civil engine's feature types of published properties (Bentley.RalmeNo.Objects.FeaturePropertyTypes;
// declared by no part). 019 stores the value as an integer in the published custom attribute; no part names a member,
// so the engine's numbering is not written here.
namespace Bentley.RalmeNo.Objects
{
    public enum FeaturePropertyTypes
    {
    }
}
