/*
 * Gives an entity a read-only name and a flag that says whether it is named.
 */
using System;

namespace Bentley.RalmeNo.Model
{
    public partial interface INamedEntity
    {
        String Name { get; }
        bool IsNamed { get; }

    }
}
