/*
 * Holds a vertical parabola's station, length and elevation, and writes them into a
 * caller-supplied PVIData marked with type code 32.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Bentley.InRoads.Sdk.Common
{
    [StructLayout(LayoutKind.Sequential)]
    public struct VParabolaData
    {
        #region properties

        [SpecialName]
        internal unsafe PVIData* get_CStructPoint(PVIData* pVI)
        {
            pVI->station = station;
            pVI->elevation = elevation;
            // The length is split evenly between both tangents, so a length of 400 gives
            // fwdTangent 200 and bkTangent 200.
            pVI->fwdTangent = length / 2.0;
            pVI->bkTangent = length / 2.0;
            pVI->type = 32;
            return pVI;
        }
        #endregion
        public VParabolaData(
            double stn,
            double len,
            double ele
            )
        {
            station = stn;
            length = len;
            elevation = ele;
        }
        public double station;
        public double length;
        public double elevation;
    }
}
