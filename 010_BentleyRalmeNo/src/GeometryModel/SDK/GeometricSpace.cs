/*
 * Abstract model entity that wraps a native geometric space as a ConsensusItem.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
{
	public abstract class GeometricSpace : ModelEntity
	{
		internal unsafe GeometricSpace(Cif.GeometryModel.SDK.GeometricSpace* native)
			: base((Cif.SDK.ConsensusItem*)native)
		{
		}
	}
}
