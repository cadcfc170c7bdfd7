namespace Bentley.RalmeNo.GeometryModel.SDK
{
	/// <summary>
	/// An entity with a name (read from the native item); passes the native item straight to ModelEntity.
	/// </summary>
	public abstract partial class NamedModelEntity : ModelEntity
	{
		protected unsafe NamedModelEntity(Cif.SDK.ConsensusItem* item)
			: base(item)
		{
		}
	}
}
