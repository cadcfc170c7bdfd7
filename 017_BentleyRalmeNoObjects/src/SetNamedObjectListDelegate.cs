using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to set the INamedList associated to the relationship.
	/// </summary>
	/// <param name="instance">The instance of the object.</param>
	/// <param name="relation">The handle to the directed relationship class.</param>
	/// <param name="list">The NamedList.</param>
	public delegate void SetNamedObjectListDelegate(object instance, DirectedRelationship relation, INamedList list);
}
