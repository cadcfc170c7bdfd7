/*
 * Wraps native geometry-model collections and entities for managed callers, and exposes them
 * through the standard enumeration interfaces. Each collection-base class holds a pointer to a
 * native collection. It steps through that collection by passing the pointer to Module1 routines,
 * and it deletes the collection when disposed. Each enumerator class forwards Reset, MoveNext and
 * Current to one of those cursor objects and keeps no position of its own. Each collection class
 * implements IEnumerable<T> in one of two ways: over a single shared cursor that it rewinds on
 * every GetEnumerator call, or over a Generator delegate that supplies a fresh cursor each time.
 * The entity classes are abstract wrappers that pass a typed native pointer to their base as a
 * ConsensusItem pointer.
 */
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Adapts a SuperElevationSectionCollectionWrapper to IEnumerator&lt;SuperElevationSection&gt;.
    /// The position lives in the wrapper, so two enumerators built over the same wrapper advance
    /// together.
    /// </summary>
    class SuperElevationSectionEnumerator : System.Collections.Generic.IEnumerator
        <Bentley.RalmeNo.GeometryModel.SDK.SuperElevationSection>
    {
        /// <summary>
        /// Cursor that every member forwards to. It is not owned here: Dispose leaves it untouched
        /// and still usable.
        /// </summary>
        SuperElevationSectionCollectionWrapper m_col;

        public SuperElevationSectionEnumerator(SuperElevationSectionCollectionWrapper col)
        {
            m_col = col;
        }

        /// <summary>
        /// Rewinds the wrapper itself rather than a private index, so any other enumerator sharing
        /// the same wrapper is rewound too.
        /// </summary>
        public virtual void Reset()
        {
            m_col.Reset();
        }

        /// <summary>
        /// Returns the wrapper's own answer. Current is only meaningful after this has returned
        /// true.
        /// </summary>
        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        /// <summary>
        /// Asks the wrapper for its current item on every read and caches nothing, so the value
        /// always follows the wrapper's position.
        /// </summary>
        Bentley.RalmeNo.GeometryModel.SDK.SuperElevationSection System.Collections.Generic.IEnumerator
            <Bentley.RalmeNo.GeometryModel.SDK.SuperElevationSection>.Current
        {
            get
            {
                return m_col.GetCurrent();
            }
        }

        /// <summary>
        /// Casts this to the generic interface so the non-generic property runs the same getter and
        /// yields the same item as the typed one.
        /// </summary>
        public virtual object Current
        {
            get
            {
                return ((System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.SuperElevationSection>)this).Current;
            }
        }

        /// <summary>
        /// Has an empty body, so disposing releases nothing. Subclasses can override it to add
        /// cleanup, and Dispose() will reach their override.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        /// <summary>
        /// Follows the standard dispose pattern: Dispose(true), then SuppressFinalize so the GC
        /// does not queue this object for finalization.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Same forwarding adapter as the one above, over a CantCollectionBase. Reset, MoveNext and
    /// Current all act on that shared cursor.
    /// </summary>
    class CantEnumerator : System.Collections.Generic.IEnumerator
        <Bentley.RalmeNo.GeometryModel.SDK.Cant>
    {
        /// <summary>
        /// Collection base whose Reset, MoveNext and GetCurrent drive this enumerator. Disposing
        /// the enumerator does not dispose it.
        /// </summary>
        CantCollectionBase m_col;

        public CantEnumerator(CantCollectionBase col)
        {
            m_col = col;
        }

        public virtual void Reset()
        {
            m_col.Reset();
        }

        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        Bentley.RalmeNo.GeometryModel.SDK.Cant System.Collections.Generic.IEnumerator
            <Bentley.RalmeNo.GeometryModel.SDK.Cant>.Current
        {
            get
            {
                // Each read goes back to the collection base, so the result changes whenever
                // MoveNext advances it.
                return m_col.GetCurrent();
            }
        }

        public virtual object Current
        {
            get
            {
                // Routes through the explicit generic Current, so both interfaces return one and
                // the same Cant object.
                return ((System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Cant>)this).Current;
            }
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Forwarding adapter over a LinearAssociatedSpaceCollectionCursor. All enumeration state stays
    /// in that cursor.
    /// </summary>
    class LinearAssociatedSpaceEnumerator : System.Collections.Generic.IEnumerator
        <Bentley.RalmeNo.GeometryModel.SDK.LinearAssociatedSpace>
    {
        /// <summary>
        /// Not owned here: disposing the enumerator leaves it untouched.
        /// </summary>
        LinearAssociatedSpaceCollectionCursor m_col;

        public LinearAssociatedSpaceEnumerator(LinearAssociatedSpaceCollectionCursor col)
        {
            m_col = col;
        }

        public virtual void Reset()
        {
            // Rewinding the cursor here also rewinds every other enumerator that shares it.
            m_col.Reset();
        }

        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        Bentley.RalmeNo.GeometryModel.SDK.LinearAssociatedSpace System.Collections.Generic.IEnumerator
            <Bentley.RalmeNo.GeometryModel.SDK.LinearAssociatedSpace>.Current
        {
            get
            {
                return m_col.GetCurrent();
            }
        }

        public virtual object Current
        {
            get
            {
                // Non-generic access delegates to the generic getter, so the two properties can
                // never disagree.
                return ((System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.LinearAssociatedSpace>)this).Current;
            }
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Forwarding adapter over a ProfileCollectionBase, giving it the standard
    /// IEnumerator&lt;Profile&gt; shape for foreach and LINQ.
    /// </summary>
    class ProfileEnumerator : System.Collections.Generic.IEnumerator
        <Bentley.RalmeNo.GeometryModel.SDK.Profile>
    {
        ProfileCollectionBase m_col;

        public ProfileEnumerator(ProfileCollectionBase col)
        {
            m_col = col;
        }

        public virtual void Reset()
        {
            m_col.Reset();
        }

        public virtual bool MoveNext()
        {
            // False from the base ends a foreach loop. The adapter adds no end check of its own.
            return m_col.MoveNext();
        }

        Bentley.RalmeNo.GeometryModel.SDK.Profile System.Collections.Generic.IEnumerator
            <Bentley.RalmeNo.GeometryModel.SDK.Profile>.Current
        {
            get
            {
                return m_col.GetCurrent();
            }
        }

        public virtual object Current
        {
            get
            {
                // Delegates to the typed Current, so both views return the same Profile instance.
                return ((System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Profile>)this).Current;
            }
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley
{
    /// <summary>
    /// Sequential layout of exactly eight bytes, which matches the single long field, so a pointer
    /// to this struct can be handed to native code as is.
    /// </summary>
    [System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential, Size = 8)]
    [System.Runtime.CompilerServices.NativeCppClassAttribute]
    unsafe struct NativeHandle
    {
        /// <summary>
        /// Raw 64-bit handle value. No managed member of this struct reads it; its bytes make up
        /// the whole struct.
        /// </summary>
        private long m_value;

        /// <summary>
        /// Takes a pointer rather than a value, so Module1.awc works on the caller's own storage
        /// and not on a copy.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public static void ReleaseNativeHandle(NativeHandle* handle)
        {
            Module1.awc(handle);
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Enumerable over annotation definitions. This type only ever sets m_generator to null, so
    /// every GetEnumerator call wraps the same AnnotationDefinitionEnumerator, and each new
    /// enumeration resets it and starts again from the first item.
    /// </summary>
    class AnnotationDefinitionCollection : System.Collections.Generic.IEnumerable
        <Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition>
    {
        /// <summary>
        /// The single cursor that every enumeration of this collection reuses.
        /// </summary>
        AnnotationDefinitionEnumerator m_col;

        /// <summary>
        /// Delegate type for producing a separate cursor per enumeration. GetEnumeratorExp prefers
        /// it over m_col whenever it is set.
        /// </summary>
        public delegate AnnotationDefinitionEnumerator Generator();
        Generator m_generator;

        public AnnotationDefinitionCollection(AnnotationDefinitionEnumerator col)
        {
            m_generator = null;
            m_col = col;
        }

        /// <summary>
        /// Picks the enumeration path. With a generator, each call gets its own cursor. Otherwise
        /// it wraps the shared m_col and rewinds it before handing it out.
        /// </summary>
        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // No Reset is called on this path, so the new cursor is used from whatever
                // position the generator returns it in.
                return new AnnotationDefinitionEnumerator2(m_generator());
            }
            else
            {
                var enumerator = new AnnotationDefinitionEnumerator2(m_col);
                enumerator.Reset();
                return enumerator;
            }
        }

        /// <summary>
        /// Both the generic and the non-generic GetEnumerator funnel into GetEnumeratorExp, so
        /// overriding that one method changes both.
        /// </summary>
        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
    }
    /// <summary>
    /// Turns an AnnotationDefinitionEnumerator, which supplies Reset, MoveNext and GetCurrent, into
    /// a standard IEnumerator&lt;AnnotationDefinition&gt;.
    /// </summary>
    class AnnotationDefinitionEnumerator2 : System.Collections.Generic.IEnumerator
        <Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition>
    {
        AnnotationDefinitionEnumerator m_col;

        public AnnotationDefinitionEnumerator2(AnnotationDefinitionEnumerator col)
        {
            m_col = col;
        }

        public virtual void Reset()
        {
            m_col.Reset();
        }

        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition System.Collections.Generic.IEnumerator
            <Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition>.Current
        {
            get
            {
                // Reads the item at the wrapped cursor's position each time. Nothing is stored in
                // this adapter.
                return m_col.GetCurrent();
            }
        }

        public virtual object Current
        {
            get
            {
                return ((System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.AnnotationDefinition>)this).Current;
            }
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Abstract entity wrapper. The internal constructor restricts creation to this assembly, and
    /// the native pointer is upcast to ConsensusItem* for the NamedModelEntity base.
    /// </summary>
    public abstract class RoleSetOverrides : NamedModelEntity
    {
        internal unsafe RoleSetOverrides(Bentley.Cif.GeometryModel.SDK.RoleSetOverrides* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native)
        {
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    abstract unsafe partial class RoleSetOverridesCollectionBase : System.IDisposable
    {
        /// <summary>
        /// Native collection pointer, which may be null. When it is null, Reset does nothing and
        /// MoveNext returns false, so the sequence is empty.
        /// </summary>
        Bentley.Cif.SDK.RoleSetOverridesNativeCollection* m_col;

        internal void Reset()
        {
            if (m_col != null)
            {
                // The pointer is cast to ObjectCollectionBase* so that the same Module1 routine
                // serves every collection type in this namespace.
                Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
            }
            // Keeps this wrapper reachable until the native call has returned, so the GC cannot
            // collect it while native code is still using m_col.
            System.GC.KeepAlive(this);
        }

        internal bool MoveNext()
        {
            if (m_col != null)
            {
                // Captures the native result first, so that KeepAlive can run before the value is
                // returned.
                bool ret = Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
                System.GC.KeepAlive(this);
                return ret;
            }
            else
            {
                // Keeps the same reachability call on the null branch, so both paths end the same
                // way.
                System.GC.KeepAlive(this);
                return false;
            }
        }

        /// <summary>
        /// DeleteNativeCollection runs only when disposing is true. A call with false releases
        /// nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                DeleteNativeCollection();
            }
        }

        /// <summary>
        /// Releases the native collection, then suppresses finalization so the GC does not treat
        /// the object as still needing cleanup.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Concrete subclass that adds nothing but a constructor. It passes the native collection
    /// pointer to the base so the abstract base can be instantiated.
    /// </summary>
    unsafe class RoleSetOverridesAdaptor : Bentley.RalmeNo.SDK.RoleSetOverridesCollectionBase
    {
        public RoleSetOverridesAdaptor(Bentley.Cif.SDK.RoleSetOverridesNativeCollection* col):base(col)
        {
        }
    }
    /// <summary>
    /// Abstract wrapper over a native AnnotationGroupReference. It is named, so it derives from
    /// NamedModelEntity.
    /// </summary>
    public abstract class AnnotationGroupReference : NamedModelEntity
    {
        internal unsafe AnnotationGroupReference(Bentley.Cif.GeometryModel.SDK.AnnotationGroupReference* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native)
        {
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    abstract unsafe partial class AnnotationGroupReferenceCollectionBase : System.IDisposable
    {
        /// <summary>
        /// Pointer to the native reference collection. A null pointer yields an empty enumeration.
        /// </summary>
        Bentley.Cif.SDK.AnnotationGroupReferenceNativeCollection* m_col;

        internal void Reset()
        {
            if (m_col != null)
            {
                // Rewinds through the shared ObjectCollectionBase routine, as every collection
                // base here does.
                Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
            }
            System.GC.KeepAlive(this);
        }

        internal bool MoveNext()
        {
            if (m_col != null)
            {
                // Advances the native cursor, and holds the wrapper alive until the call has
                // finished.
                bool ret = Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
                System.GC.KeepAlive(this);
                return ret;
            }
            else
            {
                System.GC.KeepAlive(this);
                return false;
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The native collection is deleted only on an explicit Dispose, because only that
                // path passes true.
                DeleteNativeCollection();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Its only constructor leaves m_generator null, so every enumerator shares m_col. Each
    /// GetEnumerator rewinds it, and starting a second foreach therefore restarts a first one that
    /// is still running.
    /// </summary>
    class RoleSetOverridesCollection : System.Collections.Generic.IEnumerable
        <Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides>
    {
        RoleSetOverridesCollectionBase m_col;

        public delegate RoleSetOverridesCollectionBase Generator();
        Generator m_generator;

        public RoleSetOverridesCollection(RoleSetOverridesCollectionBase col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // Generator path: a new RoleSetOverridesCollectionBase for each call. It is
                // neither rewound nor disposed here.
                return new RoleSetOverridesEnumerator(m_generator());
            }
            else
            {
                // Wraps the shared base, then rewinds it, so a new loop starts at the first item
                // even after an earlier pass ended part-way.
                var enumerator = new RoleSetOverridesEnumerator(m_col);
                enumerator.Reset();
                return enumerator;
            }
        }

        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
    }
    /// <summary>
    /// Forwards to a RoleSetOverridesCollectionBase, whose Reset and MoveNext are internal, so
    /// callers can only step through it by way of this adapter.
    /// </summary>
    class RoleSetOverridesEnumerator : System.Collections.Generic.IEnumerator
        <Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides>
    {
        RoleSetOverridesCollectionBase m_col;

        public RoleSetOverridesEnumerator(RoleSetOverridesCollectionBase col)
        {
            m_col = col;
        }

        public virtual void Reset()
        {
            m_col.Reset();
        }

        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides System.Collections.Generic.IEnumerator
            <Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides>.Current
        {
            get
            {
                // Takes the current item from the collection base. It is valid only after MoveNext
                // has returned true.
                return m_col.GetCurrent();
            }
        }

        public virtual object Current
        {
            get
            {
                return ((System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.RoleSetOverrides>)this).Current;
            }
        }

        /// <summary>
        /// Intentionally empty. The collection base, not the enumerator, owns the native
        /// collection.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Derives from ModelEntity rather than NamedModelEntity, unlike the named wrappers around it.
    /// </summary>
    public abstract class Annotation : ModelEntity
    {
        internal unsafe Annotation(Bentley.Cif.GeometryModel.SDK.Annotation* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native)
        {
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    abstract unsafe partial class AnnotationCollectionBase : System.IDisposable
    {
        /// <summary>
        /// Native annotation collection. It may be null, in which case enumeration yields nothing.
        /// </summary>
        Bentley.Cif.SDK.AnnotationNativeCollection* m_col;

        internal void Reset()
        {
            if (m_col != null)
            {
                Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
            }
            System.GC.KeepAlive(this);
        }

        internal bool MoveNext()
        {
            if (m_col != null)
            {
                // Result is returned only after KeepAlive, so the wrapper outlives the native call
                // that reads m_col.
                bool ret = Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
                System.GC.KeepAlive(this);
                return ret;
            }
            else
            {
                System.GC.KeepAlive(this);
                return false;
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Deletes the native annotation collection on an explicit dispose only.
                DeleteNativeCollection();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Makes AnnotationCollectionBase constructible by forwarding a native pointer to the base
    /// constructor.
    /// </summary>
    unsafe class AnnotationAdaptor : Bentley.RalmeNo.SDK.AnnotationCollectionBase
    {
        public AnnotationAdaptor(Bentley.Cif.SDK.AnnotationNativeCollection* col):base(col)
        {
        }
    }
    /// <summary>
    /// Abstract named wrapper. Its native Role pointer is stored by the base as a ConsensusItem
    /// pointer.
    /// </summary>
    public abstract class Role : NamedModelEntity
    {
        internal unsafe Role(Bentley.Cif.GeometryModel.SDK.Role* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native)
        {
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    abstract unsafe partial class RoleCollectionBase : System.IDisposable
    {
        /// <summary>
        /// Null here makes Reset a no-op and MoveNext return false.
        /// </summary>
        Bentley.Cif.SDK.RoleNativeCollection* m_col;

        internal void Reset()
        {
            if (m_col != null)
            {
                Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
            }
            System.GC.KeepAlive(this);
        }

        internal bool MoveNext()
        {
            if (m_col != null)
            {
                // Uses the same Module1 advance routine as every other collection base, through
                // the ObjectCollectionBase* cast.
                bool ret = Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
                System.GC.KeepAlive(this);
                return ret;
            }
            else
            {
                System.GC.KeepAlive(this);
                return false;
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Only the disposing path frees the native role collection.
                DeleteNativeCollection();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Unnamed entity wrapper over a native processing group. It derives from ModelEntity.
    /// </summary>
    public abstract class AnnotationProcessingGroup : ModelEntity
    {
        internal unsafe AnnotationProcessingGroup(Bentley.Cif.GeometryModel.SDK.AnnotationProcessingGroup* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native)
        {
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    abstract unsafe partial class AnnotationProcessingGroupCollectionBase : System.IDisposable
    {
        /// <summary>
        /// Native collection pointer. When it is null, enumeration is empty.
        /// </summary>
        Bentley.Cif.SDK.AnnotationProcessingGroupNativeCollection* m_col;

        internal void Reset()
        {
            if (m_col != null)
            {
                Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
            }
            System.GC.KeepAlive(this);
        }

        internal bool MoveNext()
        {
            if (m_col != null)
            {
                // Passes the upcast pointer to Module1.aus and returns its result once the wrapper
                // has been kept alive past the call.
                bool ret = Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
                System.GC.KeepAlive(this);
                return ret;
            }
            else
            {
                System.GC.KeepAlive(this);
                return false;
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Frees the native collection only when called through Dispose().
                DeleteNativeCollection();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Shares one AnnotationCollectionBase across all enumerations. Each GetEnumerator rewinds it,
    /// so interleaved loops interfere with each other.
    /// </summary>
    class AnnotationCollection : System.Collections.Generic.IEnumerable
        <Bentley.RalmeNo.GeometryModel.SDK.Annotation>
    {
        AnnotationCollectionBase m_col;

        public delegate AnnotationCollectionBase Generator();
        Generator m_generator;

        public AnnotationCollection(AnnotationCollectionBase col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Annotation> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                return new AnnotationEnumerator(m_generator());
            }
            else
            {
                // Rewinding the shared base here makes every foreach begin from the first
                // annotation.
                var enumerator = new AnnotationEnumerator(m_col);
                enumerator.Reset();
                return enumerator;
            }
        }

        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Annotation> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.Annotation>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
    }
    /// <summary>
    /// Adapter from AnnotationCollectionBase to IEnumerator&lt;Annotation&gt;. It holds only the
    /// reference to the base.
    /// </summary>
    class AnnotationEnumerator : System.Collections.Generic.IEnumerator
        <Bentley.RalmeNo.GeometryModel.SDK.Annotation>
    {
        AnnotationCollectionBase m_col;

        public AnnotationEnumerator(AnnotationCollectionBase col)
        {
            m_col = col;
        }

        public virtual void Reset()
        {
            m_col.Reset();
        }

        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        Bentley.RalmeNo.GeometryModel.SDK.Annotation System.Collections.Generic.IEnumerator
            <Bentley.RalmeNo.GeometryModel.SDK.Annotation>.Current
        {
            get
            {
                // Delegates to the base's GetCurrent on each access.
                return m_col.GetCurrent();
            }
        }

        public virtual object Current
        {
            get
            {
                return ((System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Annotation>)this).Current;
            }
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Built the same way as the annotation-definition collection. It wraps a single
    /// GeometryPresentationEnumerator and rewinds it on every enumeration.
    /// </summary>
    class GeometryPresentationCollection : System.Collections.Generic.IEnumerable
        <Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation>
    {
        /// <summary>
        /// Shared cursor. Every enumerator handed out wraps this same instance.
        /// </summary>
        GeometryPresentationEnumerator m_col;

        public delegate GeometryPresentationEnumerator Generator();
        Generator m_generator;

        public GeometryPresentationCollection(GeometryPresentationEnumerator col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                return new GeometryPresentationEnumerator2(m_generator());
            }
            else
            {
                // A fresh adapter around the shared cursor. The Reset that follows moves the
                // cursor itself back to the start.
                var enumerator = new GeometryPresentationEnumerator2(m_col);
                enumerator.Reset();
                return enumerator;
            }
        }

        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
    }
    /// <summary>
    /// Standard-interface adapter over a GeometryPresentationEnumerator, which provides Reset,
    /// MoveNext and GetCurrent.
    /// </summary>
    class GeometryPresentationEnumerator2 : System.Collections.Generic.IEnumerator
        <Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation>
    {
        GeometryPresentationEnumerator m_col;

        public GeometryPresentationEnumerator2(GeometryPresentationEnumerator col)
        {
            m_col = col;
        }

        public virtual void Reset()
        {
            m_col.Reset();
        }

        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation System.Collections.Generic.IEnumerator
            <Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation>.Current
        {
            get
            {
                // Current item comes straight from the wrapped cursor, with no copy kept.
                return m_col.GetCurrent();
            }
        }

        public virtual object Current
        {
            get
            {
                return ((System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.GeometryPresentation>)this).Current;
            }
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// The only collection here that accepts a Generator. With one, enumerations are independent;
    /// with a ready collection base, they share its cursor.
    /// </summary>
    class CantStationPointCollection : System.Collections.Generic.IEnumerable
        <Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint>
    {
        CantStationPointCollectionBase m_col;

        public delegate CantStationPointCollectionBase Generator();
        Generator m_generator;

        /// <summary>
        /// m_col stays null, so every enumeration must go through the generator.
        /// </summary>
        public CantStationPointCollection(Generator generator)
        {
            m_col = null;
            m_generator = generator;
        }
        /// <summary>
        /// Shared-cursor form: m_generator is null, so GetEnumeratorExp wraps and rewinds this one
        /// base.
        /// </summary>
        public CantStationPointCollection(CantStationPointCollectionBase col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // Calls the generator on every enumeration. The returned base is not kept or
                // disposed by this collection.
                return new CantStationPointEnumerator(m_generator());
            }
            else
            {
                // Reached only when no generator was given. The shared base is rewound before use.
                var enumerator = new CantStationPointEnumerator(m_col);
                enumerator.Reset();
                return enumerator;
            }
        }

        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
    }
    /// <summary>
    /// Forwarding adapter over a CantStationPointCollectionBase. It carries no position of its own.
    /// </summary>
    class CantStationPointEnumerator : System.Collections.Generic.IEnumerator
        <Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint>
    {
        CantStationPointCollectionBase m_col;

        public CantStationPointEnumerator(CantStationPointCollectionBase col)
        {
            m_col = col;
        }

        public virtual void Reset()
        {
            m_col.Reset();
        }

        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint System.Collections.Generic.IEnumerator
            <Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint>.Current
        {
            get
            {
                // Item comes from the base's current position. It is meaningful only after
                // MoveNext has returned true.
                return m_col.GetCurrent();
            }
        }

        public virtual object Current
        {
            get
            {
                return ((System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.CantStationPoint>)this).Current;
            }
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Plain data holder for one civil cell entry. The strings start null and the count starts at
    /// zero until set.
    /// </summary>
    public class CivilCellInfo
    {
        private int mExternalRefListCount;
        private string mSourceDGNPath;
        private string mSourceModelName;
        private string mCivilCellName;

        public string SourceDGNPath
        {
            get { return mSourceDGNPath; }
            set { mSourceDGNPath = value; }
        }

        public string SourceModelName
        {
            get { return mSourceModelName; }
            set { mSourceModelName = value; }
        }

        public string CivilCellName
        {
            get { return mCivilCellName; }
            set { mCivilCellName = value; }
        }

        /// <summary>
        /// Read-only from outside. It changes only through SetExternalRefListCount, so it cannot be
        /// set in an object initializer.
        /// </summary>
        public int ExternalRefListCount
        {
            get { return mExternalRefListCount; }
        }

        /// <summary>
        /// Stores the value unchecked. Zero, negative and repeated values are all kept as given.
        /// </summary>
        public void SetExternalRefListCount(int value)
        {
            mExternalRefListCount = value;
        }
    }

    /// <summary>
    /// Process-wide factory slot. Callers reach whatever instance was last registered through
    /// GetInstance.
    /// </summary>
    abstract class CivilCellInfoFactory
    {
        /// <summary>
        /// Static, so one factory serves the whole process. It stays null until SetFactory is
        /// called.
        /// </summary>
        static CivilCellInfoFactory s_instance;

        /// <summary>
        /// Replaces any earlier factory, so the last call wins. A null argument is stored as given.
        /// </summary>
        public static void SetFactory(CivilCellInfoFactory inst)
        {
            s_instance = inst;
        }

        /// <summary>
        /// Runs CivilSDK.Initialize before reading s_instance, so a factory registered during
        /// initialization is the one returned.
        /// </summary>
        public static CivilCellInfoFactory GetInstance()
        {
            Bentley.RalmeNo.SDK.CivilSDK.Initialize();
            return s_instance;
        }

        /// <summary>
        /// Supplies the entries that GetCivilCellInfoFromLibraries passes straight back to its
        /// callers.
        /// </summary>
        public abstract System.Collections.Generic.IEnumerable<CivilCellInfo> GetLibraryCivilCellInfo();
    }

    public abstract class CivilCell : FeaturizedModelEntity
    {
        /// <summary>
        /// Protected, so only derived wrappers construct a CivilCell. The native pointer reaches
        /// the base as a ConsensusItem*.
        /// </summary>
        protected unsafe CivilCell(Bentley.Cif.GeometryModel.SDK.CivilCell* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native)
        {

        }
        /// <summary>
        /// Reinterprets the base's m_native as a CivilCell pointer. Without KeepAlive, the caller
        /// must keep this wrapper referenced while using the pointer.
        /// </summary>
        public unsafe Bentley.Cif.GeometryModel.SDK.CivilCell* GetNativeP()
        {
            return (Bentley.Cif.GeometryModel.SDK.CivilCell*)m_native;
        }

        /// <summary>
        /// Queries native state through Module1.bdd on every read, so the result is never cached.
        /// </summary>
        public unsafe bool IsValid
        {
            get
            {
                var value = Module1.bdd((Bentley.Cif.GeometryModel.SDK.CivilCell*)m_native);
                // Keeps the wrapper alive until the native query has returned, because m_native
                // belongs to it.
                System.GC.KeepAlive(this);
                return value;
            }
        }

        /// <summary>
        /// Requires a factory to be registered, either by SetFactory or during CivilSDK.Initialize;
        /// otherwise GetInstance yields null.
        /// </summary>
        public static System.Collections.Generic.IEnumerable<CivilCellInfo> GetCivilCellInfoFromLibraries()
        {
            return CivilCellInfoFactory.GetInstance().GetLibraryCivilCellInfo();
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    abstract unsafe partial class CivilCellCollectionBase : System.IDisposable
    {
        /// <summary>
        /// Native civil-cell collection. A null pointer gives an empty sequence.
        /// </summary>
        Bentley.Cif.SDK.CivilCellNativeCollection* m_col;

        internal void Reset()
        {
            if (m_col != null)
            {
                Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
            }
            System.GC.KeepAlive(this);
        }

        internal bool MoveNext()
        {
            if (m_col != null)
            {
                // Advances through the shared Module1 routine and keeps this object reachable for
                // the duration of the call.
                bool ret = Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)m_col);
                System.GC.KeepAlive(this);
                return ret;
            }
            else
            {
                System.GC.KeepAlive(this);
                return false;
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Frees the native civil-cell collection on explicit disposal only.
                DeleteNativeCollection();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Adds only a constructor that hands the native pointer to the base, so
    /// CivilCellCollectionBase has a concrete type.
    /// </summary>
    unsafe class CivilCellAdaptor : Bentley.RalmeNo.SDK.CivilCellCollectionBase
    {
        public CivilCellAdaptor(Bentley.Cif.SDK.CivilCellNativeCollection* col):base(col)
        {
        }
    }
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Enumerable over a single FeaturizedCollectionWrapper. Every GetEnumerator call rewinds that
    /// shared wrapper.
    /// </summary>
    class FeaturizedModelEntityCollection : System.Collections.Generic.IEnumerable
        <Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity>
    {
        FeaturizedCollectionWrapper m_col;

        public delegate FeaturizedCollectionWrapper Generator();
        Generator m_generator;

        public FeaturizedModelEntityCollection(FeaturizedCollectionWrapper col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                return new FeaturizedModelEntityEnumerator(m_generator());
            }
            else
            {
                // Wraps the shared wrapper, and the Reset makes each new loop restart from its
                // first entity.
                var enumerator = new FeaturizedModelEntityEnumerator(m_col);
                enumerator.Reset();
                return enumerator;
            }
        }

        System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity> System.Collections.Generic.IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
    }
    /// <summary>
    /// Forwarding adapter from FeaturizedCollectionWrapper to
    /// IEnumerator&lt;FeaturizedModelEntity&gt;. Position and items come from the wrapper.
    /// </summary>
    class FeaturizedModelEntityEnumerator : System.Collections.Generic.IEnumerator
        <Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity>
    {
        FeaturizedCollectionWrapper m_col;

        public FeaturizedModelEntityEnumerator(FeaturizedCollectionWrapper col)
        {
            m_col = col;
        }

        public virtual void Reset()
        {
            m_col.Reset();
        }

        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity System.Collections.Generic.IEnumerator
            <Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity>.Current
        {
            get
            {
                // Reads the wrapper's current entity each time; nothing is cached here.
                return m_col.GetCurrent();
            }
        }

        public virtual object Current
        {
            get
            {
                return ((System.Collections.Generic.IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.FeaturizedModelEntity>)this).Current;
            }
        }

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        /// <summary>
        /// Releases nothing of its own. The wrapper stays usable after this enumerator is disposed.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }
    }
}
