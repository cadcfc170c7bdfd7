using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// A Delegate to obtain the IObjectHolder handle associoted to the hand parameter; it also provides a copy of it at deepcopy time.
  /// </summary>
  /// <param name="instance">The instance of the object.</param>
  /// <param name="relation">The handle to the directed relationship class.</param>
  /// <returns>The ObjectHolder.</returns>
  public delegate IObjectHolder GetObjectHolderDelegate(object instance, DirectedRelationship relation);
}
