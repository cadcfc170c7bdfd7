/*
 * Holds the configured map size in inches, parsed from settings.
 */
namespace KeyMapPdf
{
    class MapSize
    {
        public double Inches;
    }
}
