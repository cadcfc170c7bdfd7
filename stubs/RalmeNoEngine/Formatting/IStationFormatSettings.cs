// Stand-in, until 007_BentleyRalmeNoFormatting is built, for its Bentley.RalmeNo.Formatting.IStationFormatSettings, which
// the SDK facade's StationFormatSettings implements (the same members as 007's IStationFormattingProvider.cs). Internal
// (seen by the SDK facade only), so it never clashes with 007's; when 007 is in All.sln, 010 references it and this file
// goes.
using System;

namespace Bentley.RalmeNo.Formatting
{
    internal interface IStationFormatSettings
    {
        IntPtr GetNative();
        int Precision { get; set; }
        int StationFormat { get; set; }
        int EquationValue { get; set; }
        char Delimiter { get; set; }
        bool OverrideUnitLengthStation { get; set; }
        double UnitStationLength { get; set; }
    }
}
