using System;
using System.Runtime.CompilerServices;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.SDK;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	public abstract class KeyStationPoint : ModelEntity
	{
		protected internal unsafe KeyStationPoint(Cif.GeometryModel.SDK.KeyStationPoint* native)
			: base((Cif.SDK.ConsensusItem*)native)
		{
		}

		/// <summary>
		/// Public, unlike the sibling accessors, and there is no GC.KeepAlive here, so callers must
		/// keep this wrapper reachable while using the pointer.
		/// </summary>
		public unsafe Cif.GeometryModel.SDK.KeyStationPoint* GetNativeP()
		{
			//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
			fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
			{
				Cif.GeometryModel.SDK.KeyStationPoint* result = (Cif.GeometryModel.SDK.KeyStationPoint*)(*(long*)ptr);
				return result;
			}
		}

		/// <summary>
		/// Returns the native int unchanged; this wrapper gives it no meaning.
		/// </summary>
		public unsafe int Method
		{
			get
			{
				//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
				fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
				{
					int result = global::Module1.cds((Cif.GeometryModel.SDK.KeyStationPoint*)(*(long*)ptr));
					GC.KeepAlive(this);
					return result;
				}
			}
		}

		/// <summary>
		/// Returned as stored natively; this getter does not tell whether it holds X or a station.
		/// </summary>
		public unsafe double PointValueXorStation
		{
			get
			{
				//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
				fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
				{
					double result = global::Module1.cdt((Cif.GeometryModel.SDK.KeyStationPoint*)(*(long*)ptr));
					GC.KeepAlive(this);
					return result;
				}
			}
		}

		/// <summary>
		/// Returned as stored natively; this getter does not tell whether it holds Y or an offset.
		/// </summary>
		public unsafe double PointValueYorOffset
		{
			get
			{
				//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
				fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
				{
					double result = global::Module1.cdu((Cif.GeometryModel.SDK.KeyStationPoint*)(*(long*)ptr));
					GC.KeepAlive(this);
					return result;
				}
			}
		}
	}
}
