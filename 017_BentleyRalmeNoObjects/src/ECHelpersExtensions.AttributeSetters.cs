/*
 * Extension wrappers that pass their arguments unchanged to the static ECHelpers setters; they add
 * to the partial classes ECHelpersRelationshipExtensions and ECHelpersClassExtensions, whose other
 * members are in the two neighbouring files.
 */
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
    // ECHelpers' helpers in the extension form the geometry model's schema factory calls them in.
    public static partial class ECHelpersRelationshipExtensions
    {
        /// <summary>
        /// Takes the whole relationship class, like SetRelationshipConstraintSameElement, while the
        /// two setters below each take a single constraint.
        /// </summary>
        public static void SetRelationshipConstraintSameElementBackward(this IECRelationshipClass rel)
        {
            ECHelpers.SetRelationshipConstraintSameElementBackward(rel);
        }

        public static void SetRelationshipConstraintCanBeUnresolved(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintCanBeUnresolved(relCst);
        }

        public static void SetRelationshipConstraintIsDependentOnReferenceAttachment(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintIsDependentOnReferenceAttachment(relCst);
        }
    }

    public static partial class ECHelpersClassExtensions
    {
        public static void SetClassIsGraphicAttribute(this IECClass ecClass)
        {
            ECHelpers.SetClassIsGraphicAttribute(ecClass);
        }
    }
}
