using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Auxiliary class to work with directed relationships.
    /// </summary>
    /// <remarks>
    /// As the ECObjects directed relationship don't contain this methods, I package them into a static class.
    /// </remarks>
    public static class DirectedRelationshipHelper
    {       
        /// <summary>
        /// Checks whetherb a directed relationship is an embedding.
        /// </summary>
        /// <param name="rel"></param>
        /// <returns></returns>
        public static bool Embeds(DirectedRelationship rel)
        {
            // Embeds is true only for an embedding relationship traversed along its strength
            // direction.
            if (rel.RelationshipClass.Strength != StrengthType.Embedding)
                return false;

            if (rel.RelatedDirection != rel.RelationshipClass.StrengthDirection)
                return false;

            return true;
        }

        /// <summary>
        /// Checks whether a directed relationship is an IS_EMBEDDED_BY type.
        /// </summary>
        /// <param name="rel"></param>
        /// <returns></returns>
        public static bool IsEmbeddedBy(DirectedRelationship rel)
        {
            if (rel.RelationshipClass.Strength != StrengthType.Embedding)
                return false;

            // IsEmbeddedBy is the mirror case: an embedding relationship traversed against its
            // strength direction.
            if (rel.RelatedDirection == rel.RelationshipClass.StrengthDirection)
                return false;

            return true;
        }

        /// <summary>
        /// Checks whether a directed relationship is an Holding.
        /// </summary>
        /// <param name="rel"></param>
        /// <returns></returns>
        public static bool Holds(DirectedRelationship rel)
        {
            // Holds and IsHeldBy follow the same direction test for holding strength.
            if (rel.RelationshipClass.Strength != StrengthType.Holding)
                return false;

            if (rel.RelatedDirection != rel.RelationshipClass.StrengthDirection)
                return false;

            return true;
        }

        /// <summary>
        /// Checks whether a directed relationship is an IS_HELD_BY type.
        /// </summary>
        /// <param name="rel"></param>
        /// <returns></returns>
        public static bool IsHeldBy(DirectedRelationship rel)
        {
            if (rel.RelationshipClass.Strength != StrengthType.Holding)
                return false;

            if (rel.RelatedDirection == rel.RelationshipClass.StrengthDirection)
                return false;

            return true;
        }
    }
}
