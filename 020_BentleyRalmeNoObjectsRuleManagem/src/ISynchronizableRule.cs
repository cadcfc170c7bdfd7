using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects.RuleManagement
{
  /// <summary>
  /// A timestamped entity
  /// </summary>
  public interface ITimeStampedEntity
  {
    /// <summary>
    /// The UTC time at which this entity has been modified (or any of its constitutive part)
    /// </summary>
    double LastModified { get;  }
  }
  /// <summary>
  /// A rule that can be made part of a "synchronization", that is, a set of interests whose LastModified timestamp will be kept up to date when
  /// its rule has been evaluated
  /// </summary>
  public interface ISynchronizableRule : ITimeStampedEntity
  {
    /// <summary>
    /// Update the evaluation timestamp of the entity
    /// </summary>
    void UpdateEvaluationTimestamp ();
    /// <summary>
    /// Get the set of interests that are timestamped
    /// </summary>
    /// <returns></returns>
    IEnumerable<ITimeStampedEntity> GetTimeStampedInterests();
  }
}
