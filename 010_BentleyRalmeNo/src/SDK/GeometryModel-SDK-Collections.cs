using System;
using System.Collections.Generic;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.GeometryModel.SDK;
using Bentley.RalmeNo.Objects.Collections;

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Wraps one native template drop enumerator, or a generator of them, so it can be used in a
    /// foreach loop.
    /// </summary>
    class TemplateDropEnumerable : IEnumerable<TemplateDrop>
    {
        public delegate NativeTemplateDropEnumeratorBase Generator();

        public TemplateDropEnumerable(NativeTemplateDropEnumeratorBase col)
        {
            // With no generator set, every enumerator made by this object wraps the same m_col.
            // Two enumerations in progress at once therefore share one cursor and advance each
            // other.
            m_generator = null;
            m_col = col;
        }

        #region IEnumerable<TemplateDrop> implementation
        /// <summary>
        /// Get the typed enumerator for this collection
        /// </summary>
        public virtual IEnumerator<TemplateDrop> GetEnumeratorExp() // NB: For CLI/C++
        {
            // A generator, when present, gives each enumeration its own native enumerator.
            // Otherwise the shared collection is reused.
            if (null != m_generator)
            {
                return new TemplateDropEnumerator(m_generator());
            }
            else
            {
                // The shared collection is reset here, so a second enumeration starts again from
                // the first item.
                var enumerator = new TemplateDropEnumerator(this.m_col);
                enumerator.Reset();
                return enumerator;
            }
        }
        /// <summary>
        /// The typed and untyped paths both go through GetEnumeratorExp, so overriding that one
        /// method covers foreach, LINQ and non-generic callers.
        /// </summary>
        IEnumerator<TemplateDrop> IEnumerable<TemplateDrop>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        /// <summary>
        /// Get the (untyped) enumerator for this collection
        /// </summary>
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        #endregion

        private NativeTemplateDropEnumeratorBase m_col;
        private Generator m_generator;
    }
}

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// This follows the same pattern as TemplateDropEnumerable, but over key stations.
    /// </summary>
    class KeyStationEnumerable : IEnumerable<KeyStation>
    {
        public delegate NativeKeyStationEnumeratorBase Generator();

        public KeyStationEnumerable(NativeKeyStationEnumeratorBase col)
        {
            // With no generator, all enumerators share this one cursor.
            m_generator = null;
            m_col = col;
        }

        #region IEnumerable<KeyStation> implementation
        /// <summary>
        /// Get the typed enumerator for this collection
        /// </summary>
        public virtual IEnumerator<KeyStation> GetEnumeratorExp() // NB: For CLI/C++
        {
            if (null != m_generator)
            {
                return new KeyStationEnumerator(m_generator());
            }
            else
            {
                // The shared cursor is reset before it is handed out.
                var enumerator = new KeyStationEnumerator(this.m_col);
                enumerator.Reset();
                return enumerator;
            }
        }
        IEnumerator<KeyStation> IEnumerable<KeyStation>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        /// <summary>
        /// Get the (untyped) enumerator for this collection
        /// </summary>
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        #endregion

        private NativeKeyStationEnumeratorBase m_col;
        private Generator m_generator;
    }
}

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// This follows the same pattern as TemplateDropEnumerable, but over point controls.
    /// </summary>
    class PointControlEnumerable : IEnumerable<PointControl>
    {
        public delegate PointControlEnumeratorBase Generator();

        public PointControlEnumerable(PointControlEnumeratorBase col)
        {
            // With no generator, all enumerators share this one cursor.
            m_generator = null;
            m_col = col;
        }

        #region IEnumerable<PointControl> implementation
        /// <summary>
        /// Get the typed enumerator for this collection
        /// </summary>
        public virtual IEnumerator<PointControl> GetEnumeratorExp() // NB: For CLI/C++
        {
            if (null != m_generator)
            {
                return new PointControlEnumerator(m_generator());
            }
            else
            {
                // The shared cursor is reset before it is handed out.
                var enumerator = new PointControlEnumerator(this.m_col);
                enumerator.Reset();
                return enumerator;
            }
        }
        IEnumerator<PointControl> IEnumerable<PointControl>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        /// <summary>
        /// Get the (untyped) enumerator for this collection
        /// </summary>
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        #endregion

        private PointControlEnumeratorBase m_col;
        private Generator m_generator;
    }
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// This follows the same pattern as TemplateDropEnumerable, but over secondary alignments.
    /// </summary>
    class SecondaryAlignmentEnumerable : IEnumerable<SecondaryAlignment>
    {
        public delegate SecondaryAlignmentEnumeratorBase Generator();

        public SecondaryAlignmentEnumerable(SecondaryAlignmentEnumeratorBase col)
        {
            // With no generator, all enumerators share this one cursor.
            m_generator = null;
            m_col = col;
        }

        #region IEnumerable<SecondaryAlignment> implementation
        /// <summary>
        /// Get the typed enumerator for this collection
        /// </summary>
        public virtual IEnumerator<SecondaryAlignment> GetEnumeratorExp() // NB: For CLI/C++
        {
            if (null != m_generator)
            {
                return new SecondaryAlignmentEnumerator(m_generator());
            }
            else
            {
                // The shared cursor is reset before it is handed out.
                var enumerator = new SecondaryAlignmentEnumerator(this.m_col);
                enumerator.Reset();
                return enumerator;
            }
        }
        IEnumerator<SecondaryAlignment> IEnumerable<SecondaryAlignment>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        /// <summary>
        /// Get the (untyped) enumerator for this collection
        /// </summary>
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        #endregion

        private SecondaryAlignmentEnumeratorBase m_col;
        private Generator m_generator;
    }
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// This follows the same pattern as TemplateDropEnumerable, but over transitions.
    /// </summary>
    class TransitionEnumerable : IEnumerable<Transition>
    {
        public delegate TransitionEnumeratorBase Generator();

        public TransitionEnumerable(TransitionEnumeratorBase col)
        {
            // With no generator, all enumerators share this one cursor.
            m_generator = null;
            m_col = col;
        }

        #region IEnumerable<Transition> implementation
        /// <summary>
        /// Get the typed enumerator for this collection
        /// </summary>
        public virtual IEnumerator<Transition> GetEnumeratorExp() // NB: For CLI/C++
        {
            if (null != m_generator)
            {
                return new TransitionEnumerator(m_generator());
            }
            else
            {
                // The shared cursor is reset before it is handed out.
                var enumerator = new TransitionEnumerator(this.m_col);
                enumerator.Reset();
                return enumerator;
            }
        }
        IEnumerator<Transition> IEnumerable<Transition>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        /// <summary>
        /// Get the (untyped) enumerator for this collection
        /// </summary>
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        #endregion

        private TransitionEnumeratorBase m_col;
        private Generator m_generator;
    }
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// This follows the same pattern as TemplateDropEnumerable, but over parametric constraints.
    /// </summary>
    class ParametricConstraintEnumerable : IEnumerable<ParametricConstraint>
    {
        public delegate ParametricConstraintEnumeratorBase Generator();

        public ParametricConstraintEnumerable(ParametricConstraintEnumeratorBase col)
        {
            // With no generator, all enumerators share this one cursor.
            m_generator = null;
            m_col = col;
        }

        #region IEnumerable<ParametricConstraint> implementation
        /// <summary>
        /// Get the typed enumerator for this collection
        /// </summary>
        public virtual IEnumerator<ParametricConstraint> GetEnumeratorExp() // NB: For CLI/C++
        {
            if (null != m_generator)
            {
                return new ParametricConstraintEnumerator(m_generator());
            }
            else
            {
                // The shared cursor is reset before it is handed out.
                var enumerator = new ParametricConstraintEnumerator(this.m_col);
                enumerator.Reset();
                return enumerator;
            }
        }
        IEnumerator<ParametricConstraint> IEnumerable<ParametricConstraint>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        /// <summary>
        /// Get the (untyped) enumerator for this collection
        /// </summary>
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        #endregion

        private ParametricConstraintEnumeratorBase m_col;
        private Generator m_generator;
    }
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// This wraps a collection wrapper type rather than an enumerator base, but the sharing rules
    /// are the same.
    /// </summary>
    class CurveWideningEnumerable : IEnumerable<CurveWidening>
    {
        public delegate CurveWideningCollectionWrapper Generator();

        public CurveWideningEnumerable(CurveWideningCollectionWrapper col)
        {
            // With no generator, all enumerators share this one cursor.
            m_generator = null;
            m_col = col;
        }

        #region IEnumerable<CurveWidening> implementation
        /// <summary>
        /// Get the typed enumerator for this collection
        /// </summary>
        public virtual IEnumerator<CurveWidening> GetEnumeratorExp() // NB: For CLI/C++
        {
            if (null != m_generator)
            {
                return new CurveWideningEnumerator(m_generator());
            }
            else
            {
                // The shared cursor is reset before it is handed out.
                var enumerator = new CurveWideningEnumerator(this.m_col);
                enumerator.Reset();
                return enumerator;
            }
        }
        IEnumerator<CurveWidening> IEnumerable<CurveWidening>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        /// <summary>
        /// Get the (untyped) enumerator for this collection
        /// </summary>
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        #endregion

        private CurveWideningCollectionWrapper m_col;
        private Generator m_generator;
    }
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// End condition exceptions are enumerated through an end-condition collection wrapper.
    /// </summary>
    class EndConditionExceptionEnumerable : IEnumerable<EndConditionException>
    {
        public delegate EndConditionCollectionWrapper Generator();

        public EndConditionExceptionEnumerable(EndConditionCollectionWrapper col)
        {
            // With no generator, all enumerators share this one cursor.
            m_generator = null;
            m_col = col;
        }

        #region IEnumerable<EndConditionException> implementation
        /// <summary>
        /// Get the typed enumerator for this collection
        /// </summary>
        public virtual IEnumerator<EndConditionException> GetEnumeratorExp() // NB: For CLI/C++
        {
            if (null != m_generator)
            {
                return new EndConditionExceptionEnumerator(m_generator());
            }
            else
            {
                // The shared cursor is reset before it is handed out.
                var enumerator = new EndConditionExceptionEnumerator(this.m_col);
                enumerator.Reset();
                return enumerator;
            }
        }
        IEnumerator<EndConditionException> IEnumerable<EndConditionException>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        /// <summary>
        /// Get the (untyped) enumerator for this collection
        /// </summary>
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }
        #endregion

        private EndConditionCollectionWrapper m_col;
        private Generator m_generator;
    }
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// This follows the same pattern as TemplateDropEnumerable, but over corridor surfaces.
    /// </summary>
    class CorridorSurfaceEnumerable : IEnumerable<CorridorSurface>
    {
        public delegate CorridorSurfaceEnumeratorBase Generator();

        public CorridorSurfaceEnumerable(CorridorSurfaceEnumeratorBase col)
        {
            // With no generator, all enumerators share this one cursor.
            m_generator = null;
            m_col = col;
        }

        #region IEnumerable<CorridorSurface> implementation
        /// <summary>
        /// Get the typed enumerator for this collection
        /// </summary>
        public virtual IEnumerator<CorridorSurface> GetEnumeratorExp() // NB: For CLI/C++
        {
            if (null != m_generator)
            {
                return new CorridorSurfaceEnumerator(m_generator());
            }
            else
            {
                // The shared cursor is reset before it is handed out.
                var enumerator = new CorridorSurfaceEnumerator(this.m_col);
                enumerator.Reset();
                return enumerator;
            }
        }
        IEnumerator<CorridorSurface> IEnumerable<CorridorSurface>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// Get the (untyped) enumerator for this collection
        /// </summary>
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        #endregion

        private CorridorSurfaceEnumeratorBase m_col;
        private Generator m_generator;
    }
}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A thin adapter: all cursor state lives in m_col, and this object holds none of its own.
    /// </summary>
    class CorridorSurfaceEnumerator : IEnumerator<CorridorSurface>
    {
        private CorridorSurfaceEnumeratorBase m_col;

        public CorridorSurfaceEnumerator(CorridorSurfaceEnumeratorBase col)
        {
            m_col = col;
        }

        #region IEnumerator<CorridorSurface> implementation
        /// <summary>
        /// Get the current element (typed)
        /// </summary>
        CorridorSurface System.Collections.Generic.IEnumerator<CorridorSurface>.Current
        {
            // Current is fetched anew from the collection on every read and is not cached. Reading
            // it before MoveNext, or after MoveNext has returned false, gives whatever GetCurrent
            // returns in that state.
            get { return m_col.GetCurrent(); }
        }

        #endregion

        #region IEnumerator implementation
        /// <summary>
        /// Get the current element (untyped)
        /// </summary>
        public virtual object Current
        {
            // The untyped Current goes through the same call as the typed one, so both views
            // always agree.
            get { return m_col.GetCurrent(); }
        }
        /// <summary>
        /// Reset the enumerator
        /// </summary>
        public virtual void Reset()
        {
            // Resetting moves the cursor of the wrapped collection, which any other enumerator
            // sharing it also sees.
            this.m_col.Reset();
        }
        /// <summary>
        /// Advance to the next member of the collection
        /// </summary>
        public virtual Boolean MoveNext()
        {
            return this.m_col.MoveNext();
        }
        #endregion

        #region IDisposable implementation
        /// <summary>
        /// The attribute sits on an empty method, so disposing this enumerator releases nothing and
        /// leaves m_col to its owner.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(Boolean bDisposing)
        {
        }
        /// <summary>
        /// Dispose managed and unmanaged resources held by this object.
        /// </summary>
        public void Dispose()
        {
            // Disposing does not dispose m_col, so the wrapped collection stays usable after a
            // foreach loop ends.
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }

}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A thin adapter over an end-condition collection wrapper. All cursor state lives in m_col.
    /// </summary>
    class EndConditionExceptionEnumerator : IEnumerator<EndConditionException>
    {
        private EndConditionCollectionWrapper m_col;

        public EndConditionExceptionEnumerator(EndConditionCollectionWrapper col)
        {
            m_col = col;
        }

        #region IEnumerator<EndConditionException> implementation
        /// <summary>
        /// Get the current element (typed)
        /// </summary>
        EndConditionException System.Collections.Generic.IEnumerator<EndConditionException>.Current
        {
            // Current is fetched anew from the collection on every read and is not cached.
            get { return m_col.GetCurrent(); }
        }

        #endregion

        #region IEnumerator implementation
        /// <summary>
        /// Get the current element (untyped)
        /// </summary>
        public virtual object Current
        {
            get { return m_col.GetCurrent(); }
        }
        /// <summary>
        /// Reset the enumerator
        /// </summary>
        public virtual void Reset()
        {
            // This moves the shared cursor of the wrapped collection.
            this.m_col.Reset();
        }
        /// <summary>
        /// Advance to the next member of the collection
        /// </summary>
        public virtual Boolean MoveNext()
        {
            return this.m_col.MoveNext();
        }
        #endregion

        #region IDisposable implementation
        /// <summary>
        /// The attribute sits on an empty method, so disposing releases nothing.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(Boolean bDisposing)
        {
        }
        /// <summary>
        /// Dispose managed and unmanaged resources held by this object.
        /// </summary>
        public void Dispose()
        {
            // The wrapped collection is left undisposed.
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }

}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A thin adapter over a curve widening collection wrapper. All cursor state lives in m_col.
    /// </summary>
    class CurveWideningEnumerator : IEnumerator<CurveWidening>
    {
        private CurveWideningCollectionWrapper m_col;

        public CurveWideningEnumerator(CurveWideningCollectionWrapper col)
        {
            m_col = col;
        }

        #region IEnumerator<CurveWidening> implementation
        /// <summary>
        /// Get the current element (typed)
        /// </summary>
        CurveWidening System.Collections.Generic.IEnumerator<CurveWidening>.Current
        {
            // Current is fetched anew from the collection on every read and is not cached.
            get { return m_col.GetCurrent(); }
        }

        #endregion

        #region IEnumerator implementation
        /// <summary>
        /// Get the current element (untyped)
        /// </summary>
        public virtual object Current
        {
            get { return m_col.GetCurrent(); }
        }
        /// <summary>
        /// Reset the enumerator
        /// </summary>
        public virtual void Reset()
        {
            // This moves the shared cursor of the wrapped collection.
            this.m_col.Reset();
        }
        /// <summary>
        /// Advance to the next member of the collection
        /// </summary>
        public virtual Boolean MoveNext()
        {
            return this.m_col.MoveNext();
        }
        #endregion

        #region IDisposable implementation
        /// <summary>
        /// The attribute sits on an empty method, so disposing releases nothing.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(Boolean bDisposing)
        {
        }
        /// <summary>
        /// Dispose managed and unmanaged resources held by this object.
        /// </summary>
        public void Dispose()
        {
            // The wrapped collection is left undisposed.
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }

}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A thin adapter over a parametric constraint enumerator base. All cursor state lives in
    /// m_col.
    /// </summary>
    class ParametricConstraintEnumerator : IEnumerator<ParametricConstraint>
    {
        private ParametricConstraintEnumeratorBase m_col;

        public ParametricConstraintEnumerator(ParametricConstraintEnumeratorBase col)
        {
            m_col = col;
        }

        #region IEnumerator<ParametricConstraint> implementation
        /// <summary>
        /// Get the current element (typed)
        /// </summary>
        ParametricConstraint System.Collections.Generic.IEnumerator<ParametricConstraint>.Current
        {
            // Current is fetched anew from the collection on every read and is not cached.
            get { return m_col.GetCurrent(); }
        }

        #endregion

        #region IEnumerator implementation
        /// <summary>
        /// Get the current element (untyped)
        /// </summary>
        public virtual object Current
        {
            get { return m_col.GetCurrent(); }
        }
        /// <summary>
        /// Reset the enumerator
        /// </summary>
        public virtual void Reset()
        {
            // This moves the shared cursor of the wrapped collection.
            this.m_col.Reset();
        }
        /// <summary>
        /// Advance to the next member of the collection
        /// </summary>
        public virtual Boolean MoveNext()
        {
            return this.m_col.MoveNext();
        }
        #endregion

        #region IDisposable implementation
        /// <summary>
        /// The attribute sits on an empty method, so disposing releases nothing.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(Boolean bDisposing)
        {
        }
        /// <summary>
        /// Dispose managed and unmanaged resources held by this object.
        /// </summary>
        public void Dispose()
        {
            // The wrapped collection is left undisposed.
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }

}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A thin adapter over a transition enumerator base. All cursor state lives in m_col.
    /// </summary>
    class TransitionEnumerator : IEnumerator<Transition>
    {
        private TransitionEnumeratorBase m_col;

        public TransitionEnumerator(TransitionEnumeratorBase col)
        {
            m_col = col;
        }

        #region IEnumerator<Transition> implementation
        /// <summary>
        /// Get the current element (typed)
        /// </summary>
        Transition System.Collections.Generic.IEnumerator<Transition>.Current
        {
            // Current is fetched anew from the collection on every read and is not cached.
            get { return m_col.GetCurrent(); }
        }

        #endregion

        #region IEnumerator implementation
        /// <summary>
        /// Get the current element (untyped)
        /// </summary>
        public virtual object Current
        {
            get { return m_col.GetCurrent(); }
        }
        /// <summary>
        /// Reset the enumerator
        /// </summary>
        public virtual void Reset()
        {
            // This moves the shared cursor of the wrapped collection.
            this.m_col.Reset();
        }
        /// <summary>
        /// Advance to the next member of the collection
        /// </summary>
        public virtual Boolean MoveNext()
        {
            return this.m_col.MoveNext();
        }
        #endregion

        #region IDisposable implementation
        /// <summary>
        /// The attribute sits on an empty method, so disposing releases nothing.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(Boolean bDisposing)
        {
        }
        /// <summary>
        /// Dispose managed and unmanaged resources held by this object.
        /// </summary>
        public void Dispose()
        {
            // The wrapped collection is left undisposed.
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }

}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A thin adapter over a secondary alignment enumerator base. All cursor state lives in m_col.
    /// </summary>
    class SecondaryAlignmentEnumerator : IEnumerator<SecondaryAlignment>
    {
        private SecondaryAlignmentEnumeratorBase m_col;

        public SecondaryAlignmentEnumerator(SecondaryAlignmentEnumeratorBase col)
        {
            m_col = col;
        }

        #region IEnumerator<SecondaryAlignment> implementation
        /// <summary>
        /// Get the current element (typed)
        /// </summary>
        SecondaryAlignment System.Collections.Generic.IEnumerator<SecondaryAlignment>.Current
        {
            // Current is fetched anew from the collection on every read and is not cached.
            get { return m_col.GetCurrent(); }
        }

        #endregion

        #region IEnumerator implementation
        /// <summary>
        /// Get the current element (untyped)
        /// </summary>
        public virtual object Current
        {
            get { return m_col.GetCurrent(); }
        }
        /// <summary>
        /// Reset the enumerator
        /// </summary>
        public virtual void Reset()
        {
            // This moves the shared cursor of the wrapped collection.
            this.m_col.Reset();
        }
        /// <summary>
        /// Advance to the next member of the collection
        /// </summary>
        public virtual Boolean MoveNext()
        {
            return this.m_col.MoveNext();
        }
        #endregion

        #region IDisposable implementation
        /// <summary>
        /// The attribute sits on an empty method, so disposing releases nothing.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(Boolean bDisposing)
        {
        }
        /// <summary>
        /// Dispose managed and unmanaged resources held by this object.
        /// </summary>
        public void Dispose()
        {
            // The wrapped collection is left undisposed.
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }

}
namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A thin adapter over a point control enumerator base. All cursor state lives in m_col.
    /// </summary>
    class PointControlEnumerator : IEnumerator<PointControl>
    {
        private PointControlEnumeratorBase m_col;

        public PointControlEnumerator(PointControlEnumeratorBase col)
        {
            m_col = col;
        }

        #region IEnumerator<PointControl> implementation
        /// <summary>
        /// Get the current element (typed)
        /// </summary>
        PointControl System.Collections.Generic.IEnumerator<PointControl>.Current
        {
            // Current is fetched anew from the collection on every read and is not cached.
            get { return m_col.GetCurrent(); }
        }

        #endregion

        #region IEnumerator implementation
        /// <summary>
        /// Get the current element (untyped)
        /// </summary>
        public virtual object Current
        {
            get { return m_col.GetCurrent(); }
        }
        /// <summary>
        /// Reset the enumerator
        /// </summary>
        public virtual void Reset()
        {
            // This moves the shared cursor of the wrapped collection.
            this.m_col.Reset();
        }
        /// <summary>
        /// Advance to the next member of the collection
        /// </summary>
        public virtual Boolean MoveNext()
        {
            return this.m_col.MoveNext();
        }
        #endregion

        #region IDisposable implementation
        /// <summary>
        /// The attribute sits on an empty method, so disposing releases nothing.
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(Boolean bDisposing)
        {
        }
        /// <summary>
        /// Dispose managed and unmanaged resources held by this object.
        /// </summary>
        public void Dispose()
        {
            // The wrapped collection is left undisposed.
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }

}
