namespace Bentley.RalmeNo.GeometryModel.SDK
{
	/// <summary>
	/// Adds no members of its own and passes the native item straight to ModelEntity.
	/// </summary>
	public abstract class NamedModelEntity : ModelEntity
	{
		protected unsafe NamedModelEntity(Cif.SDK.ConsensusItem* item)
			: base(item)
		{
		}
	}
}
