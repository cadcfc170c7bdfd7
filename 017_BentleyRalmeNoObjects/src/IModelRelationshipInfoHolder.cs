namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// The IModelRelationshipInfoHolder interface.
  /// </summary>
  public interface IModelRelationshipInfoHolder
  {
    /// <summary>
    /// Sets the model relationship info.
    /// </summary>
    /// <param name="info">The model relationship info instance.</param>
    void SetModelRelationshipInfo(ModelRelationshipInfoInstance info);
    /// <summary>
    /// Gets the model relationship info
    /// </summary>
    ModelRelationshipInfoInstance Info { get; }
  }
}
