// Stand-in for the host's selection of related instances in an EC query (Bentley.EC.Persistence.Query.RelatedInstanceSelectCriteria
// and its RelatedClassSpecifier), for 019's presentation relationships: which relationship class, in which direction.
using Bentley.ECObjects.Schema;

namespace Bentley.EC.Persistence.Query
{
    public class RelatedClassSpecifier
    {
        public RelatedClassSpecifier(IECRelationshipClass relationshipClass, RelatedInstanceDirection relatedDirection)
        {
            RelationshipClass = relationshipClass;
            RelatedDirection = relatedDirection;
        }

        public IECRelationshipClass RelationshipClass { get; }

        public RelatedInstanceDirection RelatedDirection { get; }
    }

    public class RelatedInstanceSelectCriteria
    {
        public RelatedInstanceSelectCriteria(RelatedClassSpecifier relatedClassSpecifier)
        {
            RelatedClassSpecifier = relatedClassSpecifier;
        }

        public RelatedClassSpecifier RelatedClassSpecifier { get; }
    }
}
