namespace Bentley.RalmeNo.GeometryModel.SDK
{
	public abstract class KeyStationList : NamedModelEntity
	{
		internal unsafe KeyStationList(Cif.GeometryModel.SDK.KeyStationList* native)
			: base((Cif.SDK.ConsensusItem*)native)
		{
		}

		/// <summary>
		/// There is no GC.KeepAlive here, so callers must keep this list reachable while using the
		/// pointer.
		/// </summary>
		internal unsafe Cif.GeometryModel.SDK.KeyStationList* GetNativeP()
		{
			//The following fixed statement pins the location of the m_native variable in memory, so that it will not be moved by garbage collection.
			fixed (Cif.SDK.ConsensusItem** ptr = &m_native)
			{
				Cif.GeometryModel.SDK.KeyStationList* result = (Cif.GeometryModel.SDK.KeyStationList*)(*(long*)ptr);
				return result;
			}
		}
	}
}
