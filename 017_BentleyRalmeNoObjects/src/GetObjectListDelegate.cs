using Bentley.ECObjects.Schema;
using System.Collections;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A Delegate to retrieve the IList list of items associated to the handle parameter; it also provides a copy of it at deepcopy time.
	/// </summary>
	/// <param name="instance">The instance of the object.</param>
	/// <param name="relation">The handle to the directed relationship class.</param>
	/// <returns>The ObjectList.</returns>
	public delegate IList GetObjectListDelegate(object instance, DirectedRelationship relation);
}
