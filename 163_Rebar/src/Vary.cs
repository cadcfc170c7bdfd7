namespace Rebar
{
    /// <summary>
    /// One varied-bar line entered in VaryInput: the B and C ranges, their blank flags and the number of sets.
    /// </summary>
    public class Vary
    {
        public string BMin { get; set; } = "";
        public string BMax { get; set; } = "";
        public string CMin { get; set; } = "";
        public string CMax { get; set; } = "";
        public bool isBlankBMin { get; set; } = true;
        public bool isBlankBMax { get; set; } = true;
        public bool isBlankCMin { get; set; } = true;
        public bool isBlankCMax { get; set; } = true;
        public int NumberOfSets { get; set; }
    }
}
