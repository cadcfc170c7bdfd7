/*
 * Wraps a native key station list set collection pointer in Reset and MoveNext calls. Both forward
 * through the shared ObjectCollectionBase native routines, and an explicit Dispose runs clz.
 */
using System;
using System.Runtime.InteropServices;
using Bentley.Cif.SDK;

namespace Bentley.RalmeNo.SDK
{
	internal abstract partial class KeyStationListSetCollectionBase : IDisposable
	{
		/// <summary>
		/// A null pointer means Reset has no effect and MoveNext returns false straight away.
		/// </summary>
		private unsafe NativeKeyStationListSetCollection* m_col;

		internal unsafe void Reset()
		{
			NativeKeyStationListSetCollection* col = m_col;
			if (col != null)
			{
				global::Module1.aur((ObjectCollectionBase*)col);
			}
			GC.KeepAlive(this);
		}

		[return: MarshalAs(UnmanagedType.U1)]
		internal unsafe bool MoveNext()
		{
			NativeKeyStationListSetCollection* col = m_col;
			if (col != null)
			{
				// KeepAlive keeps this wrapper reachable until the native advance returns.
				bool result = global::Module1.aus((ObjectCollectionBase*)col);
				GC.KeepAlive(this);
				return result;
			}
			GC.KeepAlive(this);
			return false;
		}

		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				clz();
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
