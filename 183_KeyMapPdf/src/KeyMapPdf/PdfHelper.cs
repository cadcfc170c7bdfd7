/*
 * Returns the shorter side of the raster's georeferenced extent times percent/100; e.g. extent 50
 * by 40 at 25 percent gives 10.
 */
using Bentley.Interop.MicroStationDGN;

namespace KeyMapPdf
{
    class PdfHelper
    {
        internal static double GetScaledPdfSize(Bentley.Interop.MicroStationDGN.Raster raster, double percent)
        {
            double x = raster.GeoReferenceInformation.Extent.X;
            double y = raster.GeoReferenceInformation.Extent.Y;

            double width = x <= y ? x : y;

            double percentageMultiplier = percent / 100;

            return width * percentageMultiplier;
        }
    }
}
