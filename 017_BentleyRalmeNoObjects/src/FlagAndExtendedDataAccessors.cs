using System;
using Bentley.Collections;

namespace Bentley.RalmeNo.Objects {

    /// <summary>
    /// This interface represents access to rule's source or target.
    /// </summary>
    [KeyName("BCO.IsChangeSubstituteSource")]
    internal class IsChangeSubstituteAccessorSource : NamedValueAccessor<IsChangeSubstituteAccessorSource, bool> { }

    /// <summary>
    /// This interface represents access to rule's source or target.
    /// </summary>
    [KeyName("BCO.IsChangeSubstituteTarget")]
    internal class IsChangeSubstituteAccessorTarget : NamedValueAccessor<IsChangeSubstituteAccessorTarget, bool> { }

    /// <summary>
    /// This interface represents access to rule's source or target.
    /// </summary>
    [KeyName("BCO.CanBeUnresolvedSource")]
    internal class CanBeUnresolvedAccessorSource : NamedValueAccessor<CanBeUnresolvedAccessorSource, bool> { }

    /// <summary>
    /// This interface represents access to rule's source or target.
    /// </summary>
    [KeyName("BCO.CanBeUnresolvedTarget")]
    internal class CanBeUnresolvedAccessorTarget : NamedValueAccessor<CanBeUnresolvedAccessorTarget, bool> { }

    /// <summary>
    /// This interface represents access to rule's source or target.
    /// </summary>
    [KeyName("BCO.ReferenceCanHaveUnresolvedSource")]
    internal class ReferenceCanHaveUnresolvedAccessorSource : NamedValueAccessor<ReferenceCanHaveUnresolvedAccessorSource, bool> { }

    /// <summary>
    /// This interface represents access to rule's source or target.
    /// </summary>
    [KeyName("BCO.ReferenceCanHaveUnresolvedTarget")]
    internal class ReferenceCanHaveUnresolvedAccessorTarget : NamedValueAccessor<ReferenceCanHaveUnresolvedAccessorTarget, bool> { }

    /// <summary>
    /// This interface represents access to rule.
    /// </summary>
    [KeyName("BCO.RuleShouldBePersistedInMasterModel")]
    internal class RuleShouldBePersistedInMasterModel : NamedValueAccessor<RuleShouldBePersistedInMasterModel, bool> { }

    /// <summary>
    /// This interface represents access to information if object is implicit.
    /// </summary>
    [KeyName("BCO.IsInplicit")]
    internal class IsImplicitAccessor : NamedValueAccessor<IsImplicitAccessor, bool> { }

    /// <summary>
    /// This interface represents access to information if object is implicit.
    /// </summary>
    [KeyName("BCO.IsInplicitBase")]
    internal class IsImplicitBaseAccessor : NamedValueAccessor<IsImplicitBaseAccessor, bool> { }

    /// <summary>
    /// This interface represents access to information if object should be ignored by snapshot generation.
    /// </summary>
    [KeyName("BCO.IgnoreSnapshot")]
    public class IgnoreInSnapshotAccessor : NamedValueAccessor<IgnoreInSnapshotAccessor, bool> { }

    /// <summary>
    /// Key name string is what identifies this flag, so renaming the class leaves stored values
    /// readable but changing the string does not.
    /// </summary>
    [KeyName("BCO.IsCivilized")]
    public class IsCivilizedAccessor : NamedValueAccessor<IsCivilizedAccessor, bool> { }

    /// <summary>
    /// Holds an extended-data provider so it can be stored as a named value; the wrapped provider
    /// is whatever the constructor got, including null.
    /// </summary>
    public class ExtendedDataProxy<Type>
    {
        IExtendedDataProvider<Type> m_data;

        /// <summary>
        /// Keeps the given provider as is; no null check is made here.
        /// </summary>
        public ExtendedDataProxy( IExtendedDataProvider<Type> data )
        {
            m_data = data;
        }

        public IExtendedDataProvider<Type> Data { get { return m_data; } }
    }

    /// <summary>
    /// Same shape as ExtendedDataProxy, but wraps a per-object extended-data provider.
    /// </summary>
    public class ObjectExtendedDataProxy<Type>
    {
        IObjectExtendedDataProvider<Type> m_data;

        /// <summary>
        /// Keeps the given provider as is; no null check is made here.
        /// </summary>
        public ObjectExtendedDataProxy( IObjectExtendedDataProvider<Type> data )
        {
            m_data = data;
        }

        public IObjectExtendedDataProvider<Type> Data { get { return m_data; } }
    }

    /// <summary>
    /// Keyed by the generic argument itself, so each Type gets its own distinct proxy slot.
    /// </summary>
    public class ExtendedDataProxyAccessor<Type> : NamedValueAccessor<Type, ExtendedDataProxy<Type>> { }

    /// <summary>
    /// Keyed by the generic argument itself, so each Type gets its own distinct object-proxy slot.
    /// </summary>
    public class ObjectExtendedDataProxyAccessor<Type> : NamedValueAccessor<Type, ObjectExtendedDataProxy<Type>> { }
}
