/*
 * Chooses the more derived of two consensus items by comparing their runtime types, then their
 * direct base types, returning item2 unless item1 wins either test.
 */
using System;
using Bentley.RalmeNo.SDK;

internal static class ConsensusItemSelector
{
    internal static ConsensusItem GetMoreSpecificItem(ConsensusItem item1, ConsensusItem item2)
    {
        ConsensusItem result = item2;
        Type firstType = item1.GetType();
        Type secondType = item2.GetType();
        if (firstType.IsSubclassOf(secondType))
        {
            result = item1;
        }
        else
        {
            Type firstBase = firstType.BaseType;
            Type secondBase = secondType.BaseType;
            // Items of the same type, or sibling types sharing a base, pass here, so ties go to
            // item1.
            if (firstBase == secondBase || firstBase.IsSubclassOf(secondBase))
            {
                result = item1;
            }
        }
        return result;
    }
}
