/*
 * Adapts a FeatureDefinitionEnumerator to the standard IEnumerator of feature definitions,
 * forwarding each member to m_col. FeatureDefinitionEnumerable creates one per GetEnumerator call
 * over its stored collection without calling Reset, so where iteration begins depends on m_col's
 * current cursor.
 */
#region

using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using GM = Bentley.RalmeNo.GeometryModel.SDK;

#endregion

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Enumerator over the feature definitions of a collection.
    /// </summary>
    internal class FeatureDefinitionEnumerator2 : IEnumerator<GM.FeatureDefinition>
    {
        /// <summary>
        /// Holds the cursor; this adapter has no position of its own.
        /// </summary>
        private FeatureDefinitionEnumerator m_col;

        public FeatureDefinitionEnumerator2(FeatureDefinitionEnumerator col)
        {
            m_col = col;
        }

        GM.FeatureDefinition IEnumerator<GM.FeatureDefinition>.Current
        {
            get { return m_col.GetCurrent(); }
        }

        public virtual object Current
        {
            // Delegates to the typed Current, so both return m_col.GetCurrent().
            get { return ((IEnumerator<GM.FeatureDefinition>) this).Current; }
        }

        public virtual void Reset()
        {
            m_col.Reset();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool MoveNext()
        {
            return m_col.MoveNext();
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
        }

        /// <summary>
        /// Does not dispose m_col, since the Dispose(bool) overload is empty.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    } // end of FeatureDefinitionEnumerator2
} // end of Bentley.RalmeNo.SDK namespace
