/*
 * Binds an end condition exception to its partial horizontal geometry through the base corridor
 * element rule, which receives the model, that geometry and the exception. Evaluation first checks
 * that the target corridor element still exists; if it is gone, the rule deletes itself and stops,
 * otherwise evaluation is handed to the base class. Referenced entities are exactly those the base
 * class reports.
 */
using System.Collections.Generic;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
{
/// <summary>
/// This class implements the end conditions exceptions rule.
/// </summary>
public sealed class EndConditionExceptionsRule : BaseCorridorElementRule
{
internal static EndConditionExceptionsRule Create()
{
return new EndConditionExceptionsRule();
}

private EndConditionExceptionsRule()
{
}

/// <summary>
/// Constructor.
/// </summary>
internal EndConditionExceptionsRule(CivilModel        civilModel,
                                    EndConditionExceptions endConditionException,
                                    LinearEntity      partialHorizontal)
: base(civilModel, partialHorizontal, endConditionException)
{
}

/// <summary>
/// Lets the iterator below read the base property, since using base access inside an iterator body
/// yields unverifiable code.
/// </summary>
private IEnumerable<Entity> GetBaseInternalReferencedEntities()
{
return base.InternalReferencedEntities;
}

internal override void DoNotInheritFromBaseCorridorElementRuleInAnOutsideAssembly()
    {
    }

protected override IEnumerable<Entity> InternalReferencedEntities
    {
    get
        {
        foreach (Entity ent in GetBaseInternalReferencedEntities())
            {
            yield return ent;
            }
        }
    }

protected override RuleEvaluationReport Evaluate(IObjectTracker               objectSpace,
                                                 IEnumerable<ObjectChangeInfo> changeEvents,
                                                 DependencyCycleInfo          info)
    {
    // remove the rule if the target corridor element no longer exists
    if ((null != objectSpace) &&
        (null == TargetBaseCorridorElement))
        {
        // Marking and persisting come before the Stopped report, so base evaluation never runs
        // against a missing target.
        objectSpace.MarkForDeletion(this);
        objectSpace.PersistChanges(this);
        return new RuleEvaluationReport(RuleProcessingStatus.Stopped);
        }

    return base.Evaluate(objectSpace, changeEvents, info);
    }

protected override void CheckIntegrity (Bentley.RalmeNo.Objects.ModelIntegrityReport report)
    {
    }
}
}
