using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// A Delegate that tells whether an enumerable delegate is defined for the relationship.
  /// </summary>
  /// <param name="relation">The handle to the directed relationship class.</param>
  public delegate bool HasEnumerableDelegateForRelationDelegate(DirectedRelationship relation);
}
