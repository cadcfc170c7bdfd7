/*
 * Gives ECHelpers' relationship-building calls an extension-method form on IECSchema,
 * IECRelationshipClass and IECRelationshipConstraint. Each method passes its arguments to the
 * ECHelpers method of the same name and returns whatever that returns; it holds no state of its
 * own. The setters need an existing relationship class: the class-level ones take it whole, and
 * the constraint-level ones take one of its ends, so AddRelationship or AddImplicitRelationship
 * comes first. The overloads that take a single target class wrap it in a one-element array, so
 * they reach the same ECHelpers overload as the array forms.
 */
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// ECHelpers' relationship helpers in the extension form some schema factories call them in
    /// (schema.AddRelationship(...), constraint.SetRelationshipConstraintIsMandatory()).
    /// </summary>
    public static partial class ECHelpersRelationshipExtensions
    {
        /// <summary>
        /// The lone target becomes a one-element array, so this overload and the targetClasses
        /// overload below end in the same ECHelpers call; a null targetClass is still wrapped,
        /// which gives an array holding null.
        /// </summary>
        public static IECRelationshipClass AddRelationship(this IECSchema schema, string relName, StrengthType strength, IECClass sourceClass, Cardinality sourceCardinality, IECClass targetClass, Cardinality targetCardinality)
        {
            return ECHelpers.AddRelationship(schema, relName, strength, sourceClass, sourceCardinality, new IECClass[] { targetClass }, targetCardinality);
        }

        /// <summary>
        /// Uses the same single-target wrapping as AddRelationship, applied to the implicit
        /// variant.
        /// </summary>
        public static IECRelationshipClass AddImplicitRelationship(this IECSchema schema, string relName, StrengthType strength, IECClass sourceClass, Cardinality sourceCardinality, IECClass targetClass, Cardinality targetCardinality)
        {
            return ECHelpers.AddImplicitRelationship(schema, relName, strength, sourceClass, sourceCardinality, new IECClass[] { targetClass }, targetCardinality);
        }

        /// <summary>
        /// The array is passed on as given, with no copy or check made here.
        /// </summary>
        public static IECRelationshipClass AddRelationship(this IECSchema schema, string relName, StrengthType strength, IECClass sourceClass, Cardinality sourceCardinality, IECClass[] targetClasses, Cardinality targetCardinality)
        {
            return ECHelpers.AddRelationship(schema, relName, strength, sourceClass, sourceCardinality, targetClasses, targetCardinality);
        }

        /// <summary>
        /// Here the sources are the array and the target stays single; ECHelpers has an overload of
        /// that shape, so nothing is wrapped.
        /// </summary>
        public static IECRelationshipClass AddRelationship(this IECSchema schema, string relName, StrengthType strength, IECClass[] sourceClasses, Cardinality sourceCardinality, IECClass targetClass, Cardinality targetCardinality)
        {
            return ECHelpers.AddRelationship(schema, relName, strength, sourceClasses, sourceCardinality, targetClass, targetCardinality);
        }

        /// <summary>
        /// Implicit counterpart of the array overload above, also passed through unchanged.
        /// </summary>
        public static IECRelationshipClass AddImplicitRelationship(this IECSchema schema, string relName, StrengthType strength, IECClass sourceClass, Cardinality sourceCardinality, IECClass[] targetClasses, Cardinality targetCardinality)
        {
            return ECHelpers.AddImplicitRelationship(schema, relName, strength, sourceClass, sourceCardinality, targetClasses, targetCardinality);
        }

        /// <summary>
        /// Constraint-level setter: it receives one end, such as the Source or Target constraint of
        /// a class returned by the Add methods above.
        /// </summary>
        public static void SetRelationshipConstraintIsMandatory(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintIsMandatory(relCst);
        }

        /// <summary>
        /// Class-level setter: it receives the whole relationship class rather than one of its
        /// constraints.
        /// </summary>
        public static void SetRelationshipConstraintSameElement(this IECRelationshipClass rel)
        {
            ECHelpers.SetRelationshipConstraintSameElement(rel);
        }

        public static void SetRelationshipConstraintNoPersistChangePropagation(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintNoPersistChangePropagation(relCst);
        }

        /// <summary>
        /// This is the only class-level setter with an extra argument; wantTraverse is forwarded
        /// untouched, and ECHelpers decides what it means.
        /// </summary>
        public static void SetRelationshipConstraintCanReferenceAnotherModel(this IECRelationshipClass rel, bool wantTraverse)
        {
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(rel, wantTraverse);
        }

        public static void SetRelationshipConstraintSameModel(this IECRelationshipClass rel)
        {
            ECHelpers.SetRelationshipConstraintSameModel(rel);
        }

        public static void SetRelationshipConstraintIsDependency(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintIsDependency(relCst);
        }

        public static void SetRelationshipConstraintNoChangePropagationToParent(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintNoChangePropagationToParent(relCst);
        }

        public static void SetRelationshipConstraintReverseDefaultDeepCopyProcessing(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintReverseDefaultDeepCopyProcessing(relCst);
        }

        public static void SetRelationshipConstraintNoReferenceModificationPropagation(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(relCst);
        }

        public static void SetRelationshipConstraintIsOrdered(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintIsOrdered(relCst);
        }

        /// <summary>
        /// Backward variant of SetRelationshipConstraintSameFile, which is the last member of this
        /// class.
        /// </summary>
        public static void SetRelationshipConstraintSameFileBackward(this IECRelationshipClass rel)
        {
            ECHelpers.SetRelationshipConstraintSameFileBackward(rel);
        }

        public static void SetRelationshipConstraintIsDependencyTarget(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintIsDependencyTarget(relCst);
        }

        public static void SetRelationshipConstraintGraphicHierarchy(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintGraphicHierarchy(relCst);
        }

        public static void SetRelationshipConstraintCanReferenceNative(this IECRelationshipClass rel)
        {
            ECHelpers.SetRelationshipConstraintCanReferenceNative(rel);
        }

        public static void SetRelationshipConstraintIsSelectedPropagationDependencyTarget(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintIsSelectedPropagationDependencyTarget(relCst);
        }

        /// <summary>
        /// Unlike the other constraint setters, this one also needs the relationship class and the
        /// direction, which are forwarded in the same order alongside the constraint.
        /// </summary>
        public static void SetRelationshipConstraintIsSelectedDependencyTarget(this IECRelationshipConstraint relCst, IECRelationshipClass relation, RelatedInstanceDirection direction)
        {
            ECHelpers.SetRelationshipConstraintIsSelectedDependencyTarget(relCst, relation, direction);
        }

        public static void SetRelationshipConstraintIsNotMandatory(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintIsNotMandatory(relCst);
        }

        /// <summary>
        /// Backward variant of SetRelationshipConstraintSameModel, which appears earlier in this
        /// class.
        /// </summary>
        public static void SetRelationshipConstraintSameModelBackward(this IECRelationshipClass rel)
        {
            ECHelpers.SetRelationshipConstraintSameModelBackward(rel);
        }

        public static void SetRelationshipConstraintIsChangeSubstitute(this IECRelationshipConstraint relCst)
        {
            ECHelpers.SetRelationshipConstraintIsChangeSubstitute(relCst);
        }

        /// <summary>
        /// Named SetRelationship rather than SetRelationshipConstraint, and it takes the whole
        /// relationship class instead of one end.
        /// </summary>
        public static void SetRelationshipTargetHasProperties(this IECRelationshipClass relClass)
        {
            ECHelpers.SetRelationshipTargetHasProperties(relClass);
        }

        public static void SetRelationshipConstraintSameFile(this IECRelationshipClass rel)
        {
            ECHelpers.SetRelationshipConstraintSameFile(rel);
        }
    }
}
