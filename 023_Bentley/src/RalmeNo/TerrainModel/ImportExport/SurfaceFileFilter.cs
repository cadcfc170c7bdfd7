using Bentley.TerrainModelNET;
using Bentley.TerrainModelNET.Formats;

namespace Bentley.RalmeNo.TerrainModel.ImportExport
{
    /// <summary>
    /// The import settings of one raster surface file: its size in pixels, its units, and how many points
    /// at most the imported terrain keeps (all pixels unless set lower).
    /// </summary>
    public class SurfaceFileFilter
    {
        public SurfaceFileFilter(string fileName)
        {
            FileName = fileName;
            using (ImagePPConverter converter = ImagePPConverter.Create(fileName))
            {
                ImageSize = converter.NumberOfPixels;
                ImageUnits = converter.Units;
            }
            MaxNumberOfPoints = ImageSize;
        }

        public string FileName { get; }

        public ulong ImageSize { get; }

        public string ImageUnits { get; }

        public ulong MaxNumberOfPoints { get; set; }

        /// <summary>
        /// Reads the raster into a terrain of at most MaxNumberOfPoints points.
        /// </summary>
        public DTM DoImport()
        {
            using (ImagePPConverter converter = ImagePPConverter.Create(FileName))
            {
                return converter.ImportDTM(MaxNumberOfPoints);
            }
        }
    }
}
