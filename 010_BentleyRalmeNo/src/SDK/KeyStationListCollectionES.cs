/*
 * Presents a KeyStationListCollectionBase cursor as an enumerable and enumerator of KeyStationList
 * for use with foreach. The enumerable creates enumerators around a cursor, and every enumerator
 * member forwards to it: MoveNext advances the cursor, Current reads its item and Reset rewinds
 * it, so iteration state is held by the cursor alone.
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
    /// A ReadOnly collection of value KeyStationList
    /// </summary>
    internal class KeyStationListEnumerable : IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.KeyStationList>
        {
        KeyStationListCollectionBase m_col;
        public delegate KeyStationListCollectionBase Generator();
        Generator m_generator;
        public KeyStationListEnumerable(KeyStationListCollectionBase col) { m_generator = null; m_col = col;}
        /// <summary>
        /// If a generator exists, each call gets its own new cursor and skips the reset; without
        /// one, the single stored cursor is rewound and reused, so two live enumerations move the
        /// same position.
        /// </summary>
        public virtual IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.KeyStationList> GetEnumeratorExp() 
            {
            if (null != m_generator)             {
                return new SDK.KeyStationListEnumerator(m_generator());
            }
            var enumerator = new SDK.KeyStationListEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
            }
        IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.KeyStationList> IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.KeyStationList>.GetEnumerator() { return  GetEnumeratorExp (); }
        public virtual System.Collections.IEnumerator GetEnumerator() { return  GetEnumeratorExp (); }
        }

    internal class KeyStationListEnumerator : IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.KeyStationList>
        {
        KeyStationListCollectionBase m_col;
        public KeyStationListEnumerator(KeyStationListCollectionBase col) { m_col = col; }
        Bentley.RalmeNo.GeometryModel.SDK.KeyStationList IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.KeyStationList>.Current { get { return m_col.GetCurrent() ; } }
        /// <summary>
        /// The object-typed Current is routed through the typed one, so both return the cursor's
        /// current item.
        /// </summary>
        public virtual object Current { get { return ((IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.KeyStationList>)this).Current; } }
        public virtual void Reset() { m_col.Reset() ; }
        [return: MarshalAsAttribute (UnmanagedType.U1)]
        public virtual bool MoveNext() { return m_col.MoveNext() ; }
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAsAttribute (UnmanagedType.U1)] bool disposing)
            {
            }
        /// <summary>
        /// Dispose only suppresses finalization; the cursor is neither reset nor released.
        /// </summary>
        public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
        }
    }
