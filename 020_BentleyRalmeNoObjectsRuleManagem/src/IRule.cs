using System.Collections;
using System.Collections.Generic;

using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;


namespace Bentley.RalmeNo.Objects.RuleManagement
{
#pragma warning disable CS1591 // Missing XML comment for publicly visible type or member
  /// <summary>
  /// Lifecycle state of a rule, read and written through IRule.RuleState.
  /// </summary>
  public enum RuleState
  {
    Activate,
    Deactivate,
    Resolve,
    // The other states the civil geometry model's rules give; the rule manager treats them as Activate.
    Full, InUse, Independent, Modifying, DELETED, None, Saved, Undefined
  }
#pragma warning restore CS1591 // Missing XML comment for publicly visible type or member
  /// <summary>
  /// Base interface for <see cref="IModelRule"/> and <see cref="IUIRule"/>
  /// </summary>
  public interface IRule   
  {
    /// <summary>
    /// Gets the interests of the rule. The interests are data structures to be instantiated at runtime by calls to <see cref="ECObjects.Instance.IECInstanceAccessor.GetInstanceValue(Schema.PropertyDescriptor)"/> and 
    /// <see cref="ECObjects.Instance.IECInstanceAccessor.GetArrayValue(Schema.PropertyDescriptor)"/>. The only object that can directly implement IRule is an ECArrayValue of ECInstancValues
    /// </summary>
    /// <returns></returns>
    IEnumerable<RuleInterestReference> GetInterests();
    /// <summary>
    /// If the rule has impact on the specified object/property, then the activation framework should make sure to load the rule
    /// </summary>
    /// <param name="changeEvents"></param>
    /// <returns></returns>
    bool HasImpact(ObjectChangeInfo changeEvents);

    /// <summary>
    /// Settable so the activation framework can move a rule between activated, deactivated and
    /// resolved.
    /// </summary>
    RuleState RuleState { get; set; }
    /// <summary>
    /// True if <see cref="GetInterests"/> returns many objects
    /// </summary>
    bool CanHaveManyInterests { get; }
    /// <summary>
    /// Targets the rule writes to, as opposed to the interests it reads from GetInterests.
    /// </summary>
    IEnumerable<RuleImpactOnTarget> GetImpactOnTargets();
    /// <summary>
    /// Normal evaluates on interest impact, Always ignores interests, NoTransients ignores whether
    /// the interest is in a transient wave.
    /// </summary>
    EvaluationMode EvaluationMode { get; }
    /// <summary>
    /// True if rule to be called <b>also</b> when the interest is created
    /// </summary>
    bool EvaluateOnNew { get; }
    /// <summary>
    /// True if rule to be called also when a interest of the rule is changed with a multiple wave
    /// </summary>
    bool IsInterestedByPresentationChanges { get; }

    /// <summary>
    /// Distinct from IsInterestedByPresentationChanges; both flags are read separately.
    /// </summary>
    bool IsInterestedByChangeForPresentation { get; }

    /// <summary>
    /// True if the interest changes due to any of the impacts should activate the calculation
    /// </summary>
    bool EvaluateWhenReadOnly { get; }

    /// <summary>
    /// The synchronizable view of this rule, whose timestamped interests are kept current after
    /// evaluation.
    /// </summary>
    ISynchronizableRule AsSynchronizable { get; }

  }
}
