using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to set the IListWithProperties of items associated to the relationship.
	/// </summary>
	/// <param name="instance">The instance of the object.</param>
	/// <param name="relation">The handle to the directed relationship class.</param>
	/// <param name="list">The ObjectList with properties.</param>
	public delegate void SetObjectListWithPropertiesDelegate(object instance, DirectedRelationship relation, IListWithProperties list);
}
