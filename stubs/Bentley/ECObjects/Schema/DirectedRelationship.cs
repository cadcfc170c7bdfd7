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

        /// <summary>True when the relationship embeds the related instances (embedding strength in this direction).</summary>
        public bool Embeds
        {
            get { return RelationshipClass.Strength == StrengthType.Embedding && RelationshipClass.StrengthDirection == RelatedDirection; }
        }

        /// <summary>True when the relationship holds the related instances (holding strength in this direction).</summary>
        public bool Holds
        {
            get { return RelationshipClass.Strength == StrengthType.Holding && RelationshipClass.StrengthDirection == RelatedDirection; }
        }

        /// <summary>True when instances of the class may stand at this end of the relationship (where it starts).</summary>
        public bool RelateeSupportClass(IECClass ecClass)
        {
            IECRelationshipConstraint near = RelatedDirection == RelatedInstanceDirection.Forward ? RelationshipClass.Source : RelationshipClass.Target;
            foreach (IECRelationshipConstraintClass allowed in near.GetClasses())
            {
                if (ecClass.Is(allowed.Class) || (!near.IsPolymorphic && allowed.Class == ecClass))
                    return true;
            }
            return false;
        }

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
