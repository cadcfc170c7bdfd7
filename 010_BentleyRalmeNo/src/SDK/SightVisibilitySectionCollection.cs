/*
 * Turns a sight visibility cursor into a sequence that foreach can walk. The collection either
 * wraps an existing cursor or asks a generator for a fresh one. The enumerator it returns forwards
 * Current, Reset and MoveNext straight to that cursor, so stepping the enumerator steps the native
 * collection behind it.
 */
using System;
using System.Collections.Generic;

using Bentley.Cif.SDK;
using Bentley.RalmeNo.SDK;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.SDK
{
    using unsafe NativeLinearPoint = Bentley.Cif.LinearGeometry.SDK.LinearPoint;
    using unsafe NativeLinear = Bentley.Cif.LinearGeometry.SDK.Linear;
    using System.Runtime.InteropServices;

    using global::Bentley.RalmeNo;
    using global::Bentley.RalmeNo.LinearGeometry;

    internal class SightVisibilitySectionCollection : IEnumerable<global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection>
    {
        private SightVisibilitySectionCollectionBase m_col;
        /// <summary>
        /// Null here because the only constructor sets it so; enumeration then reuses m_col.
        /// </summary>
        private SightVisibilitySectionCollection.Generator m_generator;

        public SightVisibilitySectionCollection(SightVisibilitySectionCollectionBase col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection> GetEnumeratorExp()
        {
            // A generator supplies a new cursor for each enumeration, and that cursor is returned
            // without a Reset call.
            if (null != m_generator)
                return new SightVisibilitySectionEnumerator(m_generator());
            var enumerator = new SightVisibilitySectionEnumerator(m_col);
            // Rewinds the shared cursor first, so a second foreach over the same collection starts
            // from the beginning instead of continuing where the last one stopped.
            enumerator.Reset();
            return enumerator;
        }

        IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection> IEnumerable<global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection>.GetEnumerator()
        {
            return this.GetEnumeratorExp();
        }

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            return this.GetEnumeratorExp();
        }

        public delegate SightVisibilitySectionCollectionBase Generator();
    }
}

namespace Bentley.RalmeNo.SDK
{
    using System;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;
    using Bentley;

    internal class SightVisibilitySectionEnumerator : IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection>
    {
        private SightVisibilitySectionCollectionBase m_col;

        public SightVisibilitySectionEnumerator(SightVisibilitySectionCollectionBase col)
        {
            m_col = col;
        }

        global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection>.Current
        {
            get
            {
                // Position is tracked only by the cursor, so this reflects the cursor's last Reset
                // or MoveNext.
                return m_col.GetCurrent();
            }
        }

        public virtual object Current
        {
              get {return ((IEnumerator<global::Bentley.RalmeNo.GeometryModel.SDK.SightVisibilitySection>)this).Current; }

       }
        public virtual void Reset ()
        {
            m_col.Reset ();
        }

        public virtual bool MoveNext ()
        {
            // Returns false at once when the cursor has no native collection, which ends a
            // foreach.
            return m_col.MoveNext ();
        }

        /// <summary>
        /// Empty, so disposing the enumerator leaves the cursor and its native collection in place
        /// for later enumerations.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
