using System;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	public abstract partial class StationEquation : ModelEntity
	{
		protected internal unsafe StationEquation(Cif.GeometryModel.SDK.StationEquation* native)
			: base((Cif.SDK.ConsensusItem*)native)
		{
		}

		/// <summary>
		/// Returned straight from the native equation, with no unit conversion or validation here.
		/// </summary>
		public unsafe double DistanceAlong
		{
			get
			{
				//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
				fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
				{
					double result = global::Module1.bym((Cif.GeometryModel.SDK.StationEquation*)(*(long*)ptr));
					GC.KeepAlive(this);
					return result;
				}
			}
		}

		/// <summary>
		/// Read separately from DistanceAlong; the two values are never related or checked against
		/// each other here.
		/// </summary>
		public unsafe double EquivalentStation
		{
			get
			{
				//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
				fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
				{
					double result = global::Module1.byl((Cif.GeometryModel.SDK.StationEquation*)(*(long*)ptr));
					GC.KeepAlive(this);
					return result;
				}
			}
		}
	}
}
