/*
 * Declares named keys for flags, each as an empty class whose whole meaning lies in its KeyName
 * attribute string and the value type it hands to NamedValueAccessor. Each class passes itself as
 * the first type argument, so every key gets its own closed base type and code names a key by type
 * rather than by string. All but one key come in pairs that share a stem and differ only in a
 * Source or Target suffix, so the same flag can be held separately for either side. No logic lives
 * here; any use goes through members inherited from NamedValueAccessor.
 */
namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// The key is the attribute string, a BCO. prefix plus the stem and suffix, not the class name,
    /// so renaming a class leaves its key as it is while editing the string changes it.
    /// </summary>
    [Bentley.Collections.KeyName("BCO.NoPersistChangePropagationSource")]
    internal class NoPersistChangePropagationAccessorSource : Bentley.Collections.NamedValueAccessor<NoPersistChangePropagationAccessorSource, bool>
    {
        
    }

    [Bentley.Collections.KeyName("BCO.NoPersistChangePropagationTarget")]
    internal class NoPersistChangePropagationAccessorTarget : Bentley.Collections.NamedValueAccessor<NoPersistChangePropagationAccessorTarget, bool>
    {

    }

    [Bentley.Collections.KeyName("BCO.NoReferenceModificationPropagationSource")]
    internal class NoReferenceModificationPropagationAccessorSource : Bentley.Collections.NamedValueAccessor<NoReferenceModificationPropagationAccessorSource, bool>
    {

    }

    [Bentley.Collections.KeyName("BCO.NoReferenceModificationPropagationTarget")]
    internal class NoReferenceModificationPropagationAccessorTarget : Bentley.Collections.NamedValueAccessor<NoReferenceModificationPropagationAccessorTarget, bool>
    {

    }

    [Bentley.Collections.KeyName("BCO.IsOrderedSource")]
    internal class IsOrderedAccessorSource : Bentley.Collections.NamedValueAccessor<IsOrderedAccessorSource, bool>
    {

    }

    [Bentley.Collections.KeyName("BCO.IsOrderedTarget")]
    internal class IsOrderedAccessorTarget : Bentley.Collections.NamedValueAccessor<IsOrderedAccessorTarget, bool>
    {

    }

    [Bentley.Collections.KeyName("BCO.IsNamedSource")]
    internal class IsNamedAccessorSource : Bentley.Collections.NamedValueAccessor<IsNamedAccessorSource, bool>
    {

    }

    [Bentley.Collections.KeyName("BCO.IsNamedTarget")]
    internal class IsNamedAccessorTarget : Bentley.Collections.NamedValueAccessor<IsNamedAccessorTarget, bool>
    {

    }

    [Bentley.Collections.KeyName("BCO.HasPropertiesSource")]
    internal class HasPropertiesAccessorSource : Bentley.Collections.NamedValueAccessor<HasPropertiesAccessorSource, bool>
    {

    }

    [Bentley.Collections.KeyName("BCO.HasPropertiesTarget")]
    internal class HasPropertiesAccessorTarget : Bentley.Collections.NamedValueAccessor<HasPropertiesAccessorTarget, bool>
    {

    }

    /// <summary>
    /// The Source and Target halves of this flag are not adjacent: the unpaired
    /// ForcePersistChangePropagationToHoldingParent sits between them.
    /// </summary>
    [Bentley.Collections.KeyName("BCO.NoChangePropagationToParentSource")]
    internal class NoChangePropagationToParentAccessorSource : Bentley.Collections.NamedValueAccessor<NoChangePropagationToParentAccessorSource, bool>
    {

    }

    /// <summary>
    /// This is the only key with no Source or Target partner, and its key string ends in ToParent
    /// while the class name ends in ToHoldingParent, so search by the string as well as the class
    /// name when tracing where it is used.
    /// </summary>
    [Bentley.Collections.KeyName("BCO.ForcePersistChangePropagationToParent")]
    internal class ForcePersistChangePropagationToHoldingParent : Bentley.Collections.NamedValueAccessor<ForcePersistChangePropagationToHoldingParent, bool>
    {
        
    }

    [Bentley.Collections.KeyName("BCO.NoChangePropagationToParentTarget")]
    internal class NoChangePropagationToParentAccessorTarget : Bentley.Collections.NamedValueAccessor<NoChangePropagationToParentAccessorTarget, bool>
    {

    }

    /// <summary>
    /// The stem here already ends in Target, which is why the Target half reads
    /// IsDependencyTargetTarget; the IsDependencySource and IsDependencyTarget keys further down
    /// form a separate pair with different strings.
    /// </summary>
    [Bentley.Collections.KeyName("BCO.IsDependencyTargetSource")]
    internal class IsDependencyTargetAccessorSource : Bentley.Collections.NamedValueAccessor<IsDependencyTargetAccessorSource, bool>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsDependencyTargetTarget")]
    internal class IsDependencyTargetAccessorTarget : Bentley.Collections.NamedValueAccessor<IsDependencyTargetAccessorTarget, bool>
    {
    }

    /// <summary>
    /// Of the three selection and presentation stems that follow, two hold bools while
    /// IsSelectedDependencyTarget, between them, holds relationships.
    /// </summary>
    [Bentley.Collections.KeyName("BCO.IsSelectedPropagationDependencyTargetSource")]
    internal class IsSelectedPropagationDependencyTargetAccessorSource : Bentley.Collections.NamedValueAccessor<IsSelectedPropagationDependencyTargetAccessorSource, bool>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsSelectedPropagationDependencyTargetTarget")]
    internal class IsSelectedPropagationDependencyTargetAccessorTarget : Bentley.Collections.NamedValueAccessor<IsSelectedPropagationDependencyTargetAccessorTarget, bool>
    {
    }

    /// <summary>
    /// This pair stores an enumerable of DirectedRelationship from the ECObjects schema instead of
    /// a bool, so code reading it gets a sequence rather than a true/false flag.
    /// </summary>
    [Bentley.Collections.KeyName("BCO.IsSelectedDependencyTargetSource")]
    internal class IsSelectedDependencyTargetAccessorSource : Bentley.Collections.NamedValueAccessor<IsSelectedDependencyTargetAccessorSource, System.Collections.Generic.IEnumerable<Bentley.ECObjects.Schema.DirectedRelationship>>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsSelectedDependencyTargetTarget")]
    internal class IsSelectedDependencyTargetAccessorTarget : Bentley.Collections.NamedValueAccessor<IsSelectedDependencyTargetAccessorTarget, System.Collections.Generic.IEnumerable<Bentley.ECObjects.Schema.DirectedRelationship>>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsDependencyPresentationSource")]
    internal class IsDependencyPresentationAccessorSource : Bentley.Collections.NamedValueAccessor<IsDependencyPresentationAccessorSource, bool>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsDependencyPresentationTarget")]
    internal class IsDependencyPresentationAccessorTarget : Bentley.Collections.NamedValueAccessor<IsDependencyPresentationAccessorTarget, bool>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsDependencySource")]
    internal class IsDependencyAccessorSource : Bentley.Collections.NamedValueAccessor<IsDependencyAccessorSource, bool>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsDependencyTarget")]
    internal class IsDependencyAccessorTarget : Bentley.Collections.NamedValueAccessor<IsDependencyAccessorTarget, bool>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsDependencyForwarderSource")]
    internal class IsDependencyForwarderAccessorSource : Bentley.Collections.NamedValueAccessor<IsDependencyForwarderAccessorSource, bool>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsDependencyForwarderTarget")]
    internal class IsDependencyForwarderAccessorTarget : Bentley.Collections.NamedValueAccessor<IsDependencyForwarderAccessorTarget, bool>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsDependencyHierarchySource")]
    internal class IsDependencyHierarchyAccessorSource : Bentley.Collections.NamedValueAccessor<IsDependencyHierarchyAccessorSource, bool>
    {
    }

    [Bentley.Collections.KeyName("BCO.IsDependencyHierarchyTarget")]
    internal class IsDependencyHierarchyAccessorTarget : Bentley.Collections.NamedValueAccessor<IsDependencyHierarchyAccessorTarget, bool>
    {
    }

    /// <summary>
    /// A new flag added here follows the same form: one empty class per key, a KeyName string of
    /// its own, and the class itself as the first type argument.
    /// </summary>
    [Bentley.Collections.KeyName("BCO.IgnoreUnresolvedCheckSource")]
    internal class IgnoreUnresolvedCheckAccessorSource : Bentley.Collections.NamedValueAccessor<IgnoreUnresolvedCheckAccessorSource, bool>
    {
    }

    [Bentley.Collections.KeyName("BCO.IgnoreUnresolvedCheckTarget")]
    internal class IgnoreUnresolvedCheckAccessorTarget : Bentley.Collections.NamedValueAccessor<IgnoreUnresolvedCheckAccessorTarget, bool>
    {
    }
}
