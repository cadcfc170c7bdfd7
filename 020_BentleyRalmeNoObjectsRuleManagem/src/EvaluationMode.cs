namespace Bentley.RalmeNo.Objects.RuleManagement
{
  /// <summary>
  /// Specify when to evaluate a rule
  /// </summary>
  public enum EvaluationMode
  {
    /// <summary>
    /// evaluate whenever any of its interests are impacted
    /// </summary>
    Normal,
    /// <summary>
    /// evaluate regardless of the interest
    /// </summary>
    Always,
    /// <summary>
    /// evaluate regardless of the presence of the interest in a transient wave
    /// (but still require the interest event independently from the wave)
    /// </summary>
    NoTransients,
    /// <summary>
    /// the name the civil and geometry models' deferred rules give; the rule manager treats it as Normal
    /// </summary>
    Lazy,
    /// <summary>
    /// the other names the civil geometry model's rules give; the rule manager treats them as Normal
    /// </summary>
    Deferred, Static, Immediate, ImmediateEvaluate, Construction, Constructed, Construct, Active, Dynamic, Sequential,
    ByChange, Manual, Explicit, UponApplicationRequest, Final, OnChanges, EventDriven, TargetSurgical, Asynchronous,
    WhenInputChanges, PostProcessing, OnAnyChangeInInterests, AllEntities, Both, OnDemand, OutOfProcess, ShortTerm
  }
}
