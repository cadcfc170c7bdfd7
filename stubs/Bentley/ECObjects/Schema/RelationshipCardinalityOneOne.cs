// Stand-in for the host's named cardinality (Bentley.ECObjects.Schema.RelationshipCardinality.OneOne): exactly one, given
// as a static extension member so RelationshipCardinality itself is untouched.
namespace Bentley.ECObjects.Schema
{
    public static class RelationshipCardinalityOneOne
    {
        extension(RelationshipCardinality)
        {
            public static RelationshipCardinality OneOne => new RelationshipCardinality(1, 1);
        }
    }
}
