// Stand-in for the host's COM raster manager (Bentley.Interop.MicroStationDGN.RasterManager): the rasters of the active model.
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class RasterManagerObject : RasterManager
    {
        public Rasters Rasters
        {
            get { return new RastersObject(); }
        }
    }
}
