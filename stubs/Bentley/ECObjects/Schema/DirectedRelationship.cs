// Stand-in for the host's relationship taken in one direction (Bentley.ECObjects.Schema.DirectedRelationship): a
// relationship class and the direction from the instance at hand to the related ones; two are equal when both match.
namespace Bentley.ECObjects.Schema
{
    public class DirectedRelationship
    {
        public DirectedRelationship(IECRelationshipClass relationshipClass, RelatedInstanceDirection relatedDirection)
        {
            RelationshipClass = relationshipClass;
            RelatedDirection = relatedDirection;
        }

        public IECRelationshipClass RelationshipClass { get; }

        public RelatedInstanceDirection RelatedDirection { get; }

        /// <summary>The same relationship taken the other way.</summary>
        public DirectedRelationship ConstructInverse()
        {
            return new DirectedRelationship(RelationshipClass, RelatedDirection == RelatedInstanceDirection.Forward ? RelatedInstanceDirection.Backward : RelatedInstanceDirection.Forward);
        }

        public override bool Equals(object obj)
        {
            DirectedRelationship other = obj as DirectedRelationship;
            return other != null && other.RelatedDirection == RelatedDirection && Equals(other.RelationshipClass, RelationshipClass);
        }

        public override int GetHashCode()
        {
            return (RelationshipClass == null ? 0 : RelationshipClass.GetHashCode()) ^ (int)RelatedDirection;
        }

        public override string ToString()
        {
            return (RelationshipClass == null ? "?" : RelationshipClass.Name) + (RelatedDirection == RelatedInstanceDirection.Forward ? " ->" : " <-");
        }
    }
}
