namespace Bentley.RalmeNo.Objects.RuleManagement
{
  /// <summary>
  /// Logging services for rules.
  /// </summary>
  public interface IRuleEvaluationLogger
  {
#pragma warning disable 1591
    /// <summary>
    /// Records a message against an instance identified by ID and class name, at the given
    /// severity.
    /// </summary>
    void Add(string instanceID, string className, string detailedMessage, LogSeverity severity);
    /// <summary>
    /// Attaches a whole rule log to the instance identified by ecKey; Clear with the same key
    /// removes its entries.
    /// </summary>
    void Add(object ecKey, RuleEvaluationLog log);
#pragma warning restore 1591
    /// <summary>
    /// Purge the log entries
    /// </summary>
    void Clear(object ecKey);
  }
}
