using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects.RuleManagement
{
  /// <summary>
  /// Pairs a rule with one change that affects it.
  /// </summary>
  internal struct RuleImpactOnObject
  {
    public IRule Rule;
    public ObjectChangeInfo Change;
  }

  internal struct ActionNodeProcessResult
  {
    public RuleProcessingStatus Status;
    public bool ToSynchronize;
  }

  /// <summary>
  /// Records why processing of a rule was postponed.
  /// </summary>
  internal enum DeferredReason
  {
    Node, Filtered, EvaluationMode
  }
}
