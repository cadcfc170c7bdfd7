using Bentley.ECObjects.Schema;
using System.Collections;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to set the IList of items associated to the relationship.
	/// </summary>
	/// <param name="instance">The instance of the object.</param>
	/// <param name="relation">The handle to the directed relationship class.</param>
	/// <param name="list">The ObjectList.</param>
	public delegate void SetObjectListDelegate(object instance, DirectedRelationship relation, IList list);
}
