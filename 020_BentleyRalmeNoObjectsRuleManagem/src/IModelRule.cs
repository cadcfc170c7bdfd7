using System.Collections.Generic;

using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects.RuleManagement
{
  public interface IModelRule : IRule
  {
    /// <summary>
    /// Evaluate the rule and return a report
    /// </summary>
    /// <param name="objectTracker"></param>
    /// <param name="changeEvents"></param>
    /// <param name="transactionInfo"></param>
    /// <returns></returns>
    RuleEvaluationReport Evaluate(IObjectTracker objectTracker, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo transactionInfo);



  }
}
