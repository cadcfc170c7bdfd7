/*
 * Enumerates the names in a GCSGroup as strings through the standard IEnumerator pattern. It keeps
 * a position index, the current name, the group and a native Library pointer. Construction and
 * Reset put the cursor before the first name with no current value, and Dispose frees native state
 * through ReleaseNative.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using Bentley.GeoCoordinates;

namespace Bentley.GeoCoordinatesNET
{
	public partial class GCSNameEnumerator : IEnumerator<string>
	{
		private int m_currentIndex;
		private string m_current;
		private unsafe Library* m_library;
		private GCSGroup m_group;

		public unsafe GCSNameEnumerator(GCSGroup group)
		{
			// An index of -1 means the cursor sits before the first name, so Current returns null
			// until the enumerator is advanced.
			this.m_currentIndex = -1;
			this.m_current = null;
			this.m_library = (Library*)null;
			this.m_group = group;
		}

		public virtual string Current
		{
			get
			{
				return this.m_current;
			}
		}

		object IEnumerator.Current
		{
			get
			{
				return this.Current;
			}
		}

		public virtual void Reset()
		{
			// Only the cursor is cleared; the group and the native library pointer stay as they
			// are.
			this.m_currentIndex = -1;
			this.m_current = null;
		}

		private void Destruct()
		{
			ReleaseNative();
		}

		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			// ReleaseNative runs on both branches, so the disposing flag makes no difference to
			// cleanup.
			if (disposing)
			{
				ReleaseNative();
			}
			else
			{
				ReleaseNative();
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			// The native state is already released, so the runtime is told to skip finalization.
			GC.SuppressFinalize(this);
		}
	}
}
