/*
 * Adds a report's extents text, station range and left and right offsets to the shared palette
 * options, all starting empty or zero.
 */
namespace QuantityTakeoffManagerCore
{
    public class QuantityReportsPaletteData : PaletteData
    {
        public string ReportExtents { get; set; } = "";
        public double StartingStation { get; set; } = 0.0;
        public double EndingStation { get; set; } = 0.0;
        public double OffsetLeft { get; set; } = 0.0;
        public double OffsetRight { get; set; } = 0.0;
    }
}
