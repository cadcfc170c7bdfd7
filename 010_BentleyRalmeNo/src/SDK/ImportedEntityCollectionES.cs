/*
 * Adapts an ImportedEntityAdaptorBase cursor to the generic enumerable and enumerator interfaces
 * for ImportedEntity, so it can be walked with foreach. The enumerable hands out enumerators that
 * wrap a cursor, and each enumerator member (Current, MoveNext, Reset) delegates to that cursor,
 * so the position lives in the cursor, not the enumerator.
 */
#pragma warning disable 1591, 1573, 0114

using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Diagnostics.CodeAnalysis;
using Bentley.ECObjects.Instance;

//-----------------------------------------------------------------------------------------

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A ReadOnly collection of value ImportedEntity
    /// </summary>
    internal class ImportedEntityEnumerable : IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity>
        {
        ImportedEntityAdaptorBase m_col;
        public delegate ImportedEntityAdaptorBase Generator();
        Generator m_generator;
        public ImportedEntityEnumerable(ImportedEntityAdaptorBase col) { m_generator = null; m_col = col;}
        /// <summary>
        /// With a generator set, each call wraps a fresh cursor from it without a reset; otherwise
        /// the one stored cursor is reset and shared, so starting a second enumeration restarts any
        /// still in progress.
        /// </summary>
        public virtual IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity> GetEnumeratorExp() 
            {
            if (null != m_generator)             {
                return new SDK.ImportedEntityEnumerator(m_generator());
            }
            var enumerator = new SDK.ImportedEntityEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
            }
        IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity> IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity>.GetEnumerator() { return  GetEnumeratorExp (); }
        public virtual System.Collections.IEnumerator GetEnumerator() { return  GetEnumeratorExp (); }
        }

    internal class ImportedEntityEnumerator : IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity>
        {
        ImportedEntityAdaptorBase m_col;
        public ImportedEntityEnumerator(ImportedEntityAdaptorBase col) { m_col = col; }
        Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity>.Current { get { return m_col.GetCurrent() ; } }
        /// <summary>
        /// The non-generic Current goes through the typed one, so both read the same cursor item.
        /// </summary>
        public virtual object Current { get { return ((IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.ImportedEntity>)this).Current; } }
        public virtual void Reset() { m_col.Reset() ; }
        [return: MarshalAsAttribute (UnmanagedType.U1)]
        public virtual bool MoveNext() { return m_col.MoveNext() ; }
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAsAttribute (UnmanagedType.U1)] bool disposing)
            {
            }
        /// <summary>
        /// Disposing leaves the cursor untouched, since the protected overload has an empty body.
        /// </summary>
        public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
        }
    }
