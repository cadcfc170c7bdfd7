/*
 * An internal complex rule contract with a list accessor, a helper, a target entity, the civil
 * model, a settable RuleState from the rule management namespace, and three ways to add linear
 * entities.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using static Bentley.RalmeNo.Model.EnhancedRule;
    using Bentley.RalmeNo.Objects.RuleManagement;

    using RuleState = Bentley.RalmeNo.Objects.RuleManagement.RuleState;

    internal interface IComplexRule
    {
        ComplexListAccessor ComplexEntityListAccessor { get; }

        ComplexRuleHelper ComplexRuleHelper { get; }

        LinearEntity2d TargetLinearEntity { get; }

        /// <summary>
        /// Inserts an element between a back and an ahead element, each paired with an interval
        /// marker int, and reports success as a bool; the other two adders return the resulting
        /// ComplexRuleEntry.
        /// </summary>
        bool InsertLinearElement(
            LinearEntity2d backElement,
            int intervalMarkerBack,
            LinearEntity2d toInsertElement,
            LinearEntity2d aheadElement,
            int intervalMarkerAhead);

        ComplexRuleEntry InsertLinearEntity(
            int index,
            LinearEntity2d entity,
            ComplexRuleEntry.DirectionEnum direction);

        ComplexRuleEntry AddLinearEntity(LinearEntity2d entity, ComplexRuleEntry.DirectionEnum direction);

        RuleState RuleState { get; set; }

        CivilModel CivilModel { get; }
    }
}
