namespace Bentley.RalmeNo.GeometryModel.SDK
{
	public abstract class KeyStationListSet : ModelEntity
	{
		internal unsafe KeyStationListSet(Cif.GeometryModel.SDK.KeyStationListSet* native)
			: base((Cif.SDK.ConsensusItem*)native)
		{
		}

		/// <summary>
		/// There is no GC.KeepAlive here, so callers must keep this set reachable while the
		/// returned pointer is used.
		/// </summary>
		internal unsafe Cif.GeometryModel.SDK.KeyStationListSet* GetNativeP()
		{
			//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
			fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
			{
				Cif.GeometryModel.SDK.KeyStationListSet* result = (Cif.GeometryModel.SDK.KeyStationListSet*)(*(long*)ptr);
				return result;
			}
		}
	}
}
