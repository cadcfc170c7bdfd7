/*
 * Pairs a minimum and a maximum value. Both start as NaN, but the constructor overwrites them with
 * its arguments without checking their order.
 */
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET.Common;
using Bentley.Interop.MicroStationDGN;

namespace CONNECTGeotechTools
{
    internal class DoubleMinMax
    {
        public double Min = double.NaN;
        public double Max = double.NaN;
        public DoubleMinMax(double minIn, double maxIn)
        {
            Min = minIn;
            Max = maxIn;
        }
    }
}
