using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate to obtain the INamedObjectHolder handle associoted to the hand parameter; it also provides a copy of it at deepcopy time. 
	/// </summary>
	/// <param name="instance">The instance of the object.</param>
	/// <param name="relation">The handle to the directed relationship class.</param>
	/// <returns>The NamedObjectHolder.</returns>
	public delegate INamedObjectHolder GetNamedObjectHolderDelegate(object instance, DirectedRelationship relation);
}
