using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	/// <summary>
	/// Boolean flags are read directly from the native featurized item and are never cached here.
	/// </summary>
	public abstract partial class FeaturizedModelEntity : NamedModelEntity
	{
		protected unsafe FeaturizedModelEntity(Cif.SDK.ConsensusItem* item)
			: base(item)
		{
		}

		public unsafe bool IsFinalElement
		{
			// U1 marshals the result as a one-byte boolean.
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
				fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
				{
					// The 8-byte pointer stored in m_native is reinterpreted as a featurized item,
					// which assumes 64-bit pointers.
					bool result = global::Module1.btn((Cif.GeometryModel.SDK.FeaturizedConsensusItem*)(*(long*)ptr));
					GC.KeepAlive(this);
					return result;
				}
			}
		}

		public unsafe bool DoNotAnnotate
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
				fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
				{
					bool result = global::Module1.btm((Cif.GeometryModel.SDK.FeaturizedConsensusItem*)(*(long*)ptr));
					GC.KeepAlive(this);
					return result;
				}
			}
		}

		/// <summary>
		/// Returns whatever flag the native item holds; no check is made here against any
		/// annotation text.
		/// </summary>
		public unsafe bool RejectsEmptyStringAnnotation
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
				fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
				{
					bool result = global::Module1.bth((Cif.GeometryModel.SDK.FeaturizedConsensusItem*)(*(long*)ptr));
					GC.KeepAlive(this);
					return result;
				}
			}
		}
	}
}
