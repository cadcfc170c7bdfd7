using System.Collections.Generic;

namespace Rebar
{
    /// <summary>
    /// A unit (location) of a structure: its name, the structure it belongs to, how many are required and its
    /// bar cards. SumOfTotalWeights is summed by the report for each unit.
    /// </summary>
    public class SubUnit
    {
        public string Name { get; set; }
        public string ParentUnit { get; set; }
        public int NumRequired { get; set; }
        public List<Card> Cards { get; set; } = new List<Card>();
        public double SumOfTotalWeights { get; set; }
    }
}
