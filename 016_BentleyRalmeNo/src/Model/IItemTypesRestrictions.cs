/*
 * Takes a predicate that decides which EC instances are allowed.
 */
using System;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Model
{
    public interface IItemTypesRestrictions
    {
        void SetAllowItemTypeRestrictions(Func<IECInstance, bool> restriction);
    }
}
