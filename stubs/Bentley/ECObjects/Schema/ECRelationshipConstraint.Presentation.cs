// Stand-in for more of the host's relationship end (Bentley.ECObjects.Schema.ECRelationshipConstraint), for 019's
// presentation relationship: an end made for its relationship class (source or target), whether it names classes, and
// whether it takes a class (one of its classes, or one derived from them when polymorphic).
namespace Bentley.ECObjects.Schema
{
    public partial class ECRelationshipConstraint
    {
        public ECRelationshipConstraint()
        {
        }

        /// <summary>An end of relationshipClass (its target end when isTarget); nothing reads either back.</summary>
        public ECRelationshipConstraint(IECRelationshipClass relationshipClass, bool isTarget)
        {
        }

        public bool HasClassKeys()
        {
            return classes.Count > 0;
        }

        public virtual bool SupportsClass(IECClass ecClass)
        {
            foreach (IECClass constraintClass in classes)
            {
                if (constraintClass == ecClass || (IsPolymorphic && ecClass.Is(constraintClass)))
                    return true;
            }
            return false;
        }
    }
}
