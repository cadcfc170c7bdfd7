namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Mapped Bentley CIF object selection criteria delegate.
  /// </summary>
  /// <param name="key">The key of the selected object.</param>
  /// <returns></returns>
  public delegate ObjectSelectionCriteriaResponse
    ObjectSelectionFilter(ObjectKey key);
}
