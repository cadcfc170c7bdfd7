/*
 * Exposes read-only properties of a native conic slope through a managed wrapper. The constructor
 * hands the native pointer to the base class as a ConsensusItem pointer, and GetNativeP casts the
 * stored m_native back to the ConicSlope type. Every property getter follows one pattern: pass
 * that pointer to a Module1 function, call GC.KeepAlive, then return the value unchanged. Nothing
 * is cached or converted on the managed side.
 */
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    public abstract class ConicSlope : FeaturizedModelEntity
    {
		#region native
		internal unsafe ConicSlope(Bentley.Cif.GeometryModel.SDK.ConicSlope* native) : base((Bentley.Cif.SDK.ConsensusItem*)native)
		{}
		/// <summary>
		/// Performs only a pointer cast, with no null check, so callers get whatever m_native
		/// holds.
		/// </summary>
		internal unsafe Bentley.Cif.GeometryModel.SDK.ConicSlope* GetNativeP()
		{
			return (Bentley.Cif.GeometryModel.SDK.ConicSlope*)m_native;
		}
		#endregion

		public unsafe bool IsClockWise
		{
			// MarshalAs U1 marshals the bool as a single byte across the interop boundary, as on
			// the other bool getters here.
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				bool ret = Module1.bee(GetNativeP());
				// Keeps this wrapper reachable until the native call has returned, so it is not
				// collected while its pointer is still in use.
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe bool IsFrustum
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				bool ret = Module1.bed(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe bool IsXReverseDir
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				bool ret = Module1.bec(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe bool IsYReverseDir
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				bool ret = Module1.beb(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe bool IsBooleanDTM
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				bool ret = Module1.bea(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		/// <summary>
		/// The native integer is returned as is; no mapping to named values is done here.
		/// </summary>
		public unsafe int ElevationType
		{
			get
			{
				int ret = Module1.bdz(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double VerticalOffset
		{
			get
			{
				double ret = Module1.bdy(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double Angle
		{
			get
			{
				double ret = Module1.bdx(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double BaseSlopeRate
		{
			get
			{
				double ret = Module1.bdw(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double SideSlopeRate
		{
			get
			{
				double ret = Module1.bdv(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double OrigOffset
		{
			get
			{
				double ret = Module1.bdu(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double StarOffset
		{
			get
			{
				double ret = Module1.bdt(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double ConicHeight
		{
			get
			{
				double ret = Module1.bds(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double FrustumHeight
		{
			get
			{
				double ret = Module1.bdr(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double AngleInterval
		{
			get
			{
				double ret = Module1.bdq(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double TopRadiusPrimary
		{
			get
			{
				double ret = Module1.bdp(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}

		public unsafe double FixedElevation
		{
			get
			{
				double ret = Module1.bdo(GetNativeP());
				System.GC.KeepAlive(this);
				return ret;
			}
		}
		
    }
}
