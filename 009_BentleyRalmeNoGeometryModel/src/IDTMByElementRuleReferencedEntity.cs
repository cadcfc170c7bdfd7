/*
 * Returns a sequence of DTMEntityByElementsRule objects for the implementer.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using System.Collections.Generic;

    public interface IDTMByElementRuleReferencedEntity
    {
        IEnumerable<DTMEntityByElementsRule> GetDTMRules();
    }
}
