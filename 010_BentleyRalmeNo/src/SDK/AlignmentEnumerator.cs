using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.SDK
{
	// Defines an object that implements the enumerator pattern and can return an enumerator for the corresponding container.
	// The runtime provides enumerators for arrays and containers that implement System.Collections.IEnumerable or the generic interface System.Collections.Generic.IEnumerable<T>.
	internal class AlignmentEnumerator: IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Alignment>
	{
		#region members
		AlignmentCollectionWrapper m_col;
		bool m_ownsCol;
		#endregion
		
		#region ctors/dtors
		/// <summary>
		/// The enumerator keeps no position of its own; the wrapper holds the cursor, so Reset and
		/// MoveNext act on the shared native state. An owned wrapper is disposed with the enumerator.
		/// </summary>
		public AlignmentEnumerator(AlignmentCollectionWrapper col, bool ownsCol = false)
		{
			m_col = col;
			m_ownsCol = ownsCol;
		}
		#endregion
		
		#region IEnumerator<T> 'Members'
		/// <summary>
		/// Reading Current before the first MoveNext, or after MoveNext returned false, goes
		/// straight to the wrapper with no guard here.
		/// </summary>
		Bentley.RalmeNo.GeometryModel.SDK.Alignment IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Alignment>.Current
		{
		// Gets the element in the collection at the current position of the enumerator. (Inherited from IEnumerator<T>.)
			get { return m_col.GetCurrent(); }
		}
		#endregion

		#region IEnumerator 'Members'
		public virtual System.Object Current
		{
		// Gets the current element in the collection. (Inherited from IEnumerator.)
		    get { return ((IEnumerator<Bentley.RalmeNo.GeometryModel.SDK.Alignment>)this).Current; }
		}
		
		// Sets the enumerator to its initial position, which is before the first element in the collection.  (Inherited from IEnumerator.)
		public virtual void Reset()
		{
			m_col.Reset();
		}
		
		// Advances the enumerator to the next element of the collection.  (Inherited from IEnumerator.)
		[return: MarshalAs(UnmanagedType.U1)]
		public virtual bool MoveNext()
		{
			return m_col.MoveNext();
		}
		#endregion

		#region IDisposable 'Members'
		/// <summary>
		/// Disposing releases the collection wrapper only when this enumerator owns it, as a
		/// generated one is; a shared wrapper is left to its collection.
		/// </summary>
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing && m_ownsCol)
				m_col.Dispose();
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion
	};
}
