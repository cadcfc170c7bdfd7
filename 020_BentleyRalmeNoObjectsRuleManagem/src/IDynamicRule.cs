using System.Collections.Generic;

#pragma warning disable 1591

namespace Bentley.RalmeNo.Objects.RuleManagement
{
  /// <summary>
  /// With ths interface we provide a way of having a rule whose targets are identified with regular ECClasses
  /// </summary>
  public interface IDynamicRule
  {
    /// <summary>
    /// Gets the targets of the change being processed. Note that the interests are not passed explicitly, so the rule is supposed to have
    /// saved them from GetInterests method
    /// </summary>
    /// <param name="objectTracker"></param>
    /// <param name="changeEvents"></param>
    /// <returns></returns>
    IEnumerable<RuleImpactOnTarget> GetDynamicImpactOnTargets(IObjectTracker objectTracker, IEnumerable<ObjectChangeInfo> changeEvents);
  }
}
