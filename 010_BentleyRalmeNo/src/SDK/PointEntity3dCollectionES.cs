/*
 * Wraps a PointEntity3dEnumeratorBase cursor in the enumerable and enumerator interfaces for
 * PointEntity3d so it works with foreach. Each enumerator made by the enumerable holds a cursor
 * and forwards Current, MoveNext and Reset to it, so the enumerator keeps no position of its own
 * and relies entirely on the cursor.
 */
#pragma warning disable 1591, 1573, 0114

using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics.Contracts;
using Bentley.ECObjects.Instance;

//-----------------------------------------------------------------------------------------

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// A ReadOnly collection of value PointEntity3d
    /// </summary>
    internal class PointEntity3dEnumerable : IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d>
        {
        PointEntity3dEnumeratorBase m_col;
        public delegate PointEntity3dEnumeratorBase Generator();
        Generator m_generator;
        public PointEntity3dEnumerable(PointEntity3dEnumeratorBase col) { m_generator = null; m_col = col;}
        /// <summary>
        /// A generator, when set, supplies a separate cursor for each call and no reset is made;
        /// otherwise the stored cursor is rewound and handed to a new enumerator, so concurrent
        /// enumerations share it.
        /// </summary>
        public virtual IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d> GetEnumeratorExp() 
            {
            if (null != m_generator)             {
                return new SDK.PointEntity3dEnumerator(m_generator());
            }
            var enumerator = new SDK.PointEntity3dEnumerator(m_col);
            enumerator.Reset();
            return enumerator;
            }
        IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d> IEnumerable<Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d>.GetEnumerator() { return  GetEnumeratorExp (); }
        public virtual System.Collections.IEnumerator GetEnumerator() { return  GetEnumeratorExp (); }
        }

    internal class PointEntity3dEnumerator : IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d>
        {
        PointEntity3dEnumeratorBase m_col;
        public PointEntity3dEnumerator(PointEntity3dEnumeratorBase col) { m_col = col; }
        Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d>.Current { get { return m_col.GetCurrent() ; } }
        /// <summary>
        /// The non-generic Current delegates to the typed Current, so both read one cursor item.
        /// </summary>
        public virtual object Current { get { return ((IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.PointEntity3d>)this).Current; } }
        public virtual void Reset() { m_col.Reset() ; }
        [return: MarshalAsAttribute (UnmanagedType.U1)]
        public virtual bool MoveNext() { return m_col.MoveNext() ; }
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAsAttribute (UnmanagedType.U1)] bool disposing)
            {
            }
        /// <summary>
        /// Disposing does not touch the cursor because the protected overload has no body.
        /// </summary>
        public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
        }
    }
