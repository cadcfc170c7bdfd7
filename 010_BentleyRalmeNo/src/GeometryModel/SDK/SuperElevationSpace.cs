namespace Bentley.RalmeNo.GeometryModel.SDK
{
	public abstract class SuperElevationSpace : GeometricSpace
	{
		protected internal unsafe SuperElevationSpace(Cif.GeometryModel.SDK.SuperElevationSpace* native)
			: base((Cif.GeometryModel.SDK.GeometricSpace*)native)
		{
		}

		/// <summary>
		/// There is no GC.KeepAlive here, so callers must keep this wrapper reachable while the
		/// returned pointer is in use.
		/// </summary>
		internal unsafe Cif.GeometryModel.SDK.SuperElevationSpace* GetNativeP()
		{
			//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
			fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
			{
				Cif.GeometryModel.SDK.SuperElevationSpace* result = (Cif.GeometryModel.SDK.SuperElevationSpace*)(*(long*)ptr);
				return result;
			}
		}
	}
}
