/*
 * Holds one culvert barrel's dimensions as read from a single spreadsheet row, with ValidData
 * telling whether every value in that row converted.
 */
namespace BoxCulvertBuilder
{
    internal class BarrelData
    {
        public bool ValidData { get; set; }
        public double LengthCLCulvert { get; set; }
        /// <summary>
        /// Filled from a numeric cell rounded to the nearest whole number.
        /// </summary>
        public int NumberOfBarrels { get; set; }
        public double BarrelWidth { get; set; }
        public double BarrelHeight { get; set; }
        public double BarrelThicknessTop { get; set; }
        public double BarrelThicknessBottom { get; set; }
        public double BarrelThicknessSide { get; set; }
        public double BarrelThicknessInternal { get; set; }
        public double BarrelChamfer { get; set; }
        public double RightSkew { get; set; }
        public double LeftSkew { get; set; }
        public double Slope { get; set; }
    }
}
