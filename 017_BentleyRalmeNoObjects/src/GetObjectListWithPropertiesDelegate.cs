using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// A Delegate to retrieve the IListWithProperties list of items associated to the handle parameter; it also provides a copy of it at deepcopy time.
  /// </summary>
  /// <param name="instance">The instance of the object.</param>
  /// <param name="relation">The handle to the directed relationship class.</param>
  /// <returns>The ObjectList with properties.</returns>
  public delegate IListWithProperties GetObjectListWithPropertiesDelegate(object instance, DirectedRelationship relation);
}
