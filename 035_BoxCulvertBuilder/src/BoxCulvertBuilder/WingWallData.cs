/*
 * Holds one wing wall's dimensions for a given side and location. ValidData is true only after all
 * ten values were read; otherwise the numbers may be zero or only partly filled.
 */
namespace BoxCulvertBuilder
{
    internal class WingWallData
    {
        public bool ValidData { get; set; }
        public double SkewAngle { get; set; }
        public double WallLength { get; set; }
        public double WallHeight { get; set; }
        public double TipHeight { get; set; }
        public double WallWidth { get; set; }
        public double BaseDepth { get; set; }
        public double ToeHeight { get; set; }
        public double ToeWidth { get; set; }
        public double ToeExtension { get; set; }
        public double BackExtension { get; set; }
    }
}
