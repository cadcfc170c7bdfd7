using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to set the IObjectHolderWithProperties associated to the relationship.
	/// </summary>
	/// <param name="instance">The instance of the object.</param>
	/// <param name="relation">The handle to the directed relationship class.</param>
	/// <param name="list">The ObjectHolder with properties.</param>
	public delegate void SetObjectHolderWithPropertiesDelegate(object instance, DirectedRelationship relation, IObjectHolderWithProperties list);
}
