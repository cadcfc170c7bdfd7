/*
 * Holds one side's head wall and cutoff wall sizes; ValidData is true only when all five values
 * were read from the sheet.
 */
namespace BoxCulvertBuilder
{
    internal class HeadCutoffWallData
    {
        public bool ValidData { get; set; }
        public double HeadwallWidth { get; set; }
        public double HeadwallHeight { get; set; }
        public double CutoffWidth { get; set; }
        public double CutoffHeight { get; set; }
        public double CutoffExtension { get; set; }
    }
}
