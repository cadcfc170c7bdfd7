/*
 * Drives enumeration of a native key station collection held as a raw pointer. Reset and MoveNext
 * pass the pointer, cast to the shared ObjectCollectionBase type, to Module1 functions. A null
 * pointer makes Reset do nothing and MoveNext return false, so enumeration ends immediately.
 */
using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.SDK
{
	internal abstract partial class NativeKeyStationEnumeratorBase : IDisposable
	{
		#region members
		private unsafe Bentley.Cif.SDK.NativeKeyStationCollection* m_col;
		#endregion

		#region methods
		internal unsafe void Reset()
		{
			Bentley.Cif.SDK.NativeKeyStationCollection* col = m_col;
			if (null != col)
			{
				global::Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)col);
			}
			GC.KeepAlive(this);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		internal unsafe bool MoveNext()
		{
			Bentley.Cif.SDK.NativeKeyStationCollection* col = m_col;
			if (null != col)
			{
				bool ret = global::Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)col);
				GC.KeepAlive(this);
				return ret;
			}
			GC.KeepAlive(this);
			return false;
		}
		#endregion

		#region IDisposable 'Members'
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				DisposeCollection();
			}
		}

		/// <summary>
		/// Runs the disposing path, which calls DisposeCollection, then suppresses finalization.
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion
	}
}
