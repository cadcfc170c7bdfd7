/*
 * Pairs each 2D linear entity with a direction value and builds lists of such pairs from two
 * parallel lists. Pairs compare equal when both the entity and the direction compare equal, and
 * the hash code is built from the same two values.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
{
/// <summary>
/// Holds one direction and one linear entity. Both are fixed at construction because the setters
/// are private.
/// </summary>
internal class DirectionLinearEntityPair
    {
    public DirectionLinearEntityPair(ComplexRuleEntry.DirectionEnum direction, LinearEntity2d lineElem2d)
        {
        this.Direction = direction;
        this.Entity = lineElem2d;
        }
    /// <summary>
    /// Copies the direction and the entity out of an existing rule entry.
    /// </summary>
    public DirectionLinearEntityPair(ComplexRuleEntry entry)
        {
        this.Direction = entry.Direction;
        this.Entity = entry.LinearEntity2d;
        }

    public ComplexRuleEntry.DirectionEnum Direction
        {
        get;
        private set;
        }
    public LinearEntity2d Entity
        {
        get;
        private set;
        }

    /// <summary>
    /// Returns false for null or for any object that is not a pair. Otherwise both the entity and
    /// the direction must match.
    /// </summary>
    public override bool Equals(object obj)
        {
        DirectionLinearEntityPair o = obj as DirectionLinearEntityPair;
        if (o == null)
            return false;
        if (this.Entity != o.Entity)
            return false;
        if (this.Direction != o.Direction)
            return false;

        return true;
        }

    public override int GetHashCode()
        {
        // Adds the entity's and the direction's hash codes, so any two pairs that are equal get
        // the same hash.
        return this.Entity.GetHashCode() + this.Direction.GetHashCode();
    }
    }

internal class DirectionLinearEntityPairSet : List<DirectionLinearEntityPair>
    {
    /// <summary>
    /// Pairs element i of l2d with element i of ldirs. Lists of different lengths throw. Two empty
    /// lists give an empty set.
    /// </summary>
    static DirectionLinearEntityPairSet FromLists<T>(IList<T> l2d, IList<ComplexRuleEntry.DirectionEnum> ldirs)
        where T : LinearEntity2d
        {
        if (l2d.Count != ldirs.Count)
            throw new Exception("Entities count and directions count do not match.");

        DirectionLinearEntityPairSet returnValue = new DirectionLinearEntityPairSet();
        for (int i = 0; i < l2d.Count; i++)
            {
            returnValue.Add(new DirectionLinearEntityPair(ldirs[i], l2d[i]));
            }

        return returnValue;
        }

    /// <summary>
    /// Each public overload passes its own entity list type to the generic builder above.
    /// </summary>
    public static DirectionLinearEntityPairSet FromLists(IList<LinearEntity2dInPlan> l2d, IList<ComplexRuleEntry.DirectionEnum> ldirs)
        {
        return DirectionLinearEntityPairSet.FromLists<LinearEntity2dInPlan>(l2d, ldirs);
        }
    public static DirectionLinearEntityPairSet FromLists(IList<LinearEntity2d> l2d, IList<ComplexRuleEntry.DirectionEnum> ldirs)
        {
        return DirectionLinearEntityPairSet.FromLists<LinearEntity2d>(l2d, ldirs);
        }
    public static DirectionLinearEntityPairSet FromLists(IList<ProfileEntity> l2d, IList<ComplexRuleEntry.DirectionEnum> ldirs)
        {
        return DirectionLinearEntityPairSet.FromLists<ProfileEntity>(l2d, ldirs);
        }

    }
}
