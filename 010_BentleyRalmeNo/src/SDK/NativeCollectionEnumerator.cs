/*
 * Steps a native collection through CifGeometryModel calls, treating a null collection pointer as
 * empty: Reset then does nothing and MoveNext returns false.
 */
#pragma warning disable 1591, 1573, 0114

using System;
using System.Runtime.InteropServices;
using Bentley.Cif.SDK;
using Bentley.Cif.GeometryModel.SDK;

//-----------------------------------------------------------------------------------------

namespace Bentley.RalmeNo.SDK
{
    internal abstract partial class NativeCollectionEnumerator : IDisposable
        {
        private unsafe Bentley.Cif.SDK.NativeCollection* m_col;

        internal unsafe void Reset()
            {
            Bentley.Cif.SDK.NativeCollection* col = m_col;
            if (col != null)
                {
                CifGeometryModel.ResetCollection((Bentley.Cif.SDK.ObjectCollectionBase*)col);
                }
            }

        /// <summary>
        /// UnmanagedType.U1 marshals the bool as a single byte.
        /// </summary>
        [return: MarshalAsAttribute (UnmanagedType.U1)]
        internal unsafe bool MoveNext()
            {
            Bentley.Cif.SDK.NativeCollection* col = m_col;
            if (col != null)
                {
                return CifGeometryModel.MoveNextInCollection((Bentley.Cif.SDK.ObjectCollectionBase*)col);
                }
            return false;
            }

        /// <summary>
        /// Cleanup runs only on the explicit Dispose path, where disposing is true; the public
        /// Dispose also suppresses finalization.
        /// </summary>
        protected virtual void Dispose ([MarshalAsAttribute (UnmanagedType.U1)] bool disposing)
            {
            if (disposing)
                {
                    Cleanup();
                }
            }

        public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
        }
    }
