namespace Rebar
{
    /// <summary>
    /// One bar row (card) of a unit: size, designation, bar type, counts, the A and G hook styles, the
    /// dimension lengths B to O in decimal feet (text; "" where the bar type has no such leg), the Min and Max
    /// of a varied leg, the total bar length, and an isBlank flag for each leg. The flags start set: a leg is
    /// blank until a value or the grid clears it (VerifyIsBlankStatus only ever clears them).
    /// </summary>
    public class Card
    {
        public int BarSize { get; set; }
        public string Designation { get; set; } = "";
        public string BarType { get; set; } = "";
        public int NumberOfBars { get; set; }
        public int NumberOfSets { get; set; }
        public int AStyle { get; set; }
        public int GStyle { get; set; }
        public string BLength { get; set; } = "";
        public string CLength { get; set; } = "";
        public string DLength { get; set; } = "";
        public string ELength { get; set; } = "";
        public string FLength { get; set; } = "";
        public string HLength { get; set; } = "";
        public string JLength { get; set; } = "";
        public string KLength { get; set; } = "";
        public string NLength { get; set; } = "";
        public string OLength { get; set; } = "";
        public string BMin { get; set; } = "";
        public string BMax { get; set; } = "";
        public string CMin { get; set; } = "";
        public string CMax { get; set; } = "";
        public string DMin { get; set; } = "";
        public string DMax { get; set; } = "";
        public string EMin { get; set; } = "";
        public string EMax { get; set; } = "";
        public string FMin { get; set; } = "";
        public string FMax { get; set; } = "";
        public string OMin { get; set; } = "";
        public string OMax { get; set; } = "";
        public string TotalLength { get; set; } = "";
        public bool isBlankB { get; set; } = true;
        public bool isBlankC { get; set; } = true;
        public bool isBlankD { get; set; } = true;
        public bool isBlankE { get; set; } = true;
        public bool isBlankF { get; set; } = true;
        public bool isBlankH { get; set; } = true;
        public bool isBlankJ { get; set; } = true;
        public bool isBlankK { get; set; } = true;
        public bool isBlankN { get; set; } = true;
        public bool isBlankO { get; set; } = true;
        public bool isBlankBMin { get; set; } = true;
        public bool isBlankBMax { get; set; } = true;
        public bool isBlankCMin { get; set; } = true;
        public bool isBlankCMax { get; set; } = true;
        public bool isBlankDMin { get; set; } = true;
        public bool isBlankDMax { get; set; } = true;
        public bool isBlankEMin { get; set; } = true;
        public bool isBlankEMax { get; set; } = true;
        public bool isBlankFMin { get; set; } = true;
        public bool isBlankFMax { get; set; } = true;
        public bool isBlankHMin { get; set; } = true;
        public bool isBlankHMax { get; set; } = true;
        public bool isBlankJMin { get; set; } = true;
        public bool isBlankJMax { get; set; } = true;
        public bool isBlankOMin { get; set; } = true;
        public bool isBlankOMax { get; set; } = true;
    }
}
