// Stand-in for the host's direction formatter (Bentley.DgnPlatformNET.DirectionFormatter) of a model: a direction as
// decimal degrees.
namespace Bentley.DgnPlatformNET
{
    public class DirectionFormatter
    {
        public DirectionFormatter(DgnModel model)
        {
        }

        /// <summary>A direction as decimal degrees counter-clockwise from east, to four decimals, with the degree sign.</summary>
        public string ToStringFromRadians(double radians)
        {
            return (radians * 180.0 / System.Math.PI).ToString("0.0000", System.Globalization.CultureInfo.InvariantCulture) + "\u00B0";
        }
    }
}
