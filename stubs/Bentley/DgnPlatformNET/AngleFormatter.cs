// Stand-in for the host's angle formatter (Bentley.DgnPlatformNET.AngleFormatter): an angle as decimal degrees, to four
// decimals, with the degree sign.
using System.Globalization;

namespace Bentley.DgnPlatformNET
{
    public class AngleFormatter
    {
        public AngleFormatter(DgnModel model)
        {
        }

        /// <summary>An angle given in degrees.</summary>
        public string ToString(double degrees)
        {
            return degrees.ToString("0.0000", CultureInfo.InvariantCulture) + "\u00B0";
        }

        public string ToStringFromRadians(double radians)
        {
            return ToString(radians * 180.0 / System.Math.PI);
        }
    }
}
