namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Valid values to record the Modification operation on this ObjectSet.
  /// <seealso cref="ObjectSet"/>
  /// </summary>
  public enum AgendaModify
  {
    /// <summary>
    /// A set modify the objects it refers to. This is the default value.
    /// </summary>
    Orig = 0,
    /// <summary>
    /// A set modifies a copy of the objects it refers to.
    /// </summary>
    Copy = 1,
    /// <summary>
    /// A set modifies the objects it refers to. However, it does not reference the whole object. So in this case the objects will be NOT be deleted if the set is asked to be deleted.
    /// </summary>
    ClipOrig = 2,
    /// <summary>
    /// A set modifies a copy of the objects it refers to. However, it does not reference the whole object. So in this case the objects will be NOT be deleted if the set is asked to be deleted.
    /// </summary>
    ClipCopy = 3
  }
}
