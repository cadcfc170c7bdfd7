/*
 * Wraps a native collection of corridor surfaces kept as a pointer. Reset and MoveNext forward to
 * native calls, and Dispose releases the collection. Each method reads m_col once and skips the
 * native call when it is null. It then calls GC.KeepAlive so the wrapper stays reachable until the
 * native work ends. CorridorSurfaceAdaptor only hands its pointer to this base.
 */
using System;
using System.Runtime.InteropServices;
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.SDK
    {
    /// <summary>
    /// Steps through a native collection of corridor surfaces.
    /// </summary>
    internal abstract partial class CorridorSurfaceEnumeratorBase : IDisposable
        {
        /// <summary>
        /// May be null, in which case the enumerator acts as an empty one.
        /// </summary>
        private unsafe Bentley.Cif.SDK.kn* m_col;

        internal unsafe void Reset()
            {
            Bentley.Cif.SDK.kn* col = m_col;
            // With a null collection, Reset does nothing.
            if (col != null)
                {
                Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)col);
                }
            GC.KeepAlive(this);
            }

        /// <summary>
        /// The bool result is marshaled as a one-byte value.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        internal unsafe bool MoveNext()
            {
            Bentley.Cif.SDK.kn* col = m_col;
            // Returns what Module1.aus reports; a null collection yields false at once, so a loop
            // ends before its first item.
            if (col != null)
                {
                bool moved = Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)col);
                GC.KeepAlive(this);
                return moved;
                }
            GC.KeepAlive(this);
            return false;
            }

        /// <summary>
        /// Only the disposing path releases the collection; a call with false does nothing.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
            if (disposing)
                {
                ReleaseCollection();
                }
            }

        public void Dispose()
            {
            Dispose(true);
            // The collection is already released, so the runtime is told to skip finalization.
            GC.SuppressFinalize(this);
            }
        }
    }

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>
    /// Represents a ordered collection of CorridorSurface.
    /// </summary>
    /// <doc_internal/>
    internal class CorridorSurfaceAdaptor : CorridorSurfaceEnumeratorBase
        {
        /// <summary>
        /// Construct from a pointer to a native collection.
        /// </summary>
        /// <param name="col"></param>
        public unsafe CorridorSurfaceAdaptor
            (
            Bentley.Cif.SDK.kn* col
            ) : base(col)
            {
            }
        }
    }
