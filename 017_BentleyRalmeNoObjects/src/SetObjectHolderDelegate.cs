using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to set the IObjectHolder associated to the relationship.
	/// </summary>
	/// <param name="instance">The instance of the object.</param>
	/// <param name="relation">The handle to the directed relationship class.</param>
	/// <param name="objectHolder">The ObjectHolder.</param>
	public delegate void SetObjectHolderDelegate(object instance, DirectedRelationship relation, IObjectHolder objectHolder);
}
