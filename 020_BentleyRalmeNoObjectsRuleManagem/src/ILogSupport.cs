namespace Bentley.RalmeNo.Objects.RuleManagement
{
  /// <summary>
  /// Interface implemented by <see cref="IRule"/> objects that generate Log objects for each of the instances they
  /// create or modify.
  /// </summary>
  public interface ILogSupport
  {
    /// <summary>
    /// The rule should implement this property as an accessor to its LogMessage context
    /// </summary>
    RuleEvaluationLog LogMessage
    {
      // The rule exposes its log context here so that entries can be attached to the instances it
      // creates or modifies.
      get;
      set;
    }
  }
}
