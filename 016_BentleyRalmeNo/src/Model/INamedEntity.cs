using System;

namespace Bentley.RalmeNo.Model
{
    public interface INamedEntity
    {
        String Name { get; }
        /// <summary>
        /// Lets callers tell a named entity from an unnamed one.
        /// </summary>
        bool IsNamed { get; }

    }
}
