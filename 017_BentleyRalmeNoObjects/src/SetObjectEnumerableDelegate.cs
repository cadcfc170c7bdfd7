using Bentley.ECObjects.Schema;
using System.Collections;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to set the enumerable of items associated to the relationship.
	/// </summary>
	/// <param name="instance">The instance of the object.</param>
	/// <param name="relation">The handle to the directed relationship class.</param>
	/// <param name="enumerable">The items.</param>
	public delegate void SetObjectEnumerableDelegate(object instance, DirectedRelationship relation, IList enumerable);
}
