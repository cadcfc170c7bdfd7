using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to obtain the INamedList list of items associated to the handle parameter; it also provides a copy of it at deepcopy time.
	/// </summary>
	/// <param name="instance">The instance of the object.</param>
	/// <param name="relation">The handle to the directed relationship class.</param>
	/// <returns>The NamedList.</returns>
	public delegate INamedList GetNamedObjectListDelegate(object instance, DirectedRelationship relation);
}
