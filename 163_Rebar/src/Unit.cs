using System.Collections.Generic;

namespace Rebar
{
    /// <summary>
    /// A structure (the top level of the tree): a name and its units (SubUnits), written to and read from the
    /// project file as part of a List&lt;Unit&gt;.
    /// </summary>
    public class Unit
    {
        public string Name { get; set; }
        public List<SubUnit> SubUnits { get; set; } = new List<SubUnit>();
    }
}
