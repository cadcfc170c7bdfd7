using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to set the INamedObjectHolder associated to the relationship.
	/// </summary>
	/// <param name="instance">The instance of the object.</param>
	/// <param name="relation">The handle to the directed relationship class.</param>
	/// <param name="list">The NamedObjectHolder.</param>
	public delegate void SetNamedObjectHolderDelegate(object instance, DirectedRelationship relation, INamedObjectHolder list);
}
