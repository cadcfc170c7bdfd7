/*
 * Holds a vertical circular curve's station, radius and elevation, and copies them into a
 * caller-supplied PVIData marked with type code 16.
 */
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace Bentley.InRoads.Sdk.Common
{
    [StructLayout(LayoutKind.Sequential)]
    public struct VCircleData
    {
        public VCircleData(double stn, double rad, double ele)
        {
            station = stn;
            radius = rad;
            elevation = ele;
        }

        [SpecialName]
        internal unsafe PVIData* get_CStructPoint(PVIData* pVI)
        {
            // The method writes into the pointer it was given and returns that same pointer, so
            // the caller owns the PVIData memory.
            pVI->station = station;
            pVI->elevation = elevation;
            pVI->radius = radius;
            pVI->type = 16;
            return pVI;
        }

        public double station;
        public double radius;
        public double elevation;
    }
}
