// Stand-in for the civil engine's BCUtil (Bentley.Cif.LinearGeometry), its station strings, for the geometry model's
// (009) formatted station provider: a station string read as a distance, a distance written as a station string
// ("12+34.50": whole hundreds, the delimiter, the rest), unit-length stations carried over as the geometry model does.
// Every station format is written in that one form.
using System;
using System.Globalization;

namespace Bentley.Cif.LinearGeometry
{
    public static partial class BCUtil
    {
        private const double StationLength = 100.0;

        /// <summary>The value of a distance or station string ("1234.5", "12+34.5") times the scale; 0 when it is no number.</summary>
        public static double StringToLinear(string text, double scale, CultureInfo culture)
        {
            string plain = (text ?? string.Empty).Replace(" ", string.Empty).Replace("+", string.Empty);
            double value;
            if (!double.TryParse(plain, NumberStyles.Float, culture, out value))
                return 0.0;
            return value * scale;
        }

        /// <summary>
        /// Writes the station with the precision's decimals: "12+34.50" when delimited is not 0, else "1234.50". With the
        /// unit length overridden (0 &lt; length &lt; 100), each full unit length past the hundreds counts one station more.
        /// </summary>
        public static void GetFormattedStation(out string formatted, double station, int precision, int format, int delimited, bool overrideUnitLengthStation, double unitStationLength)
        {
            int decimals = Math.Max(0, Math.Min(15, precision));
            string sign = station < 0.0 ? "-" : string.Empty;
            double value = Math.Round(Math.Abs(station), decimals, MidpointRounding.AwayFromZero);
            double whole = Math.Floor(value / StationLength);
            double rest = Math.Round(value - whole * StationLength, decimals, MidpointRounding.AwayFromZero);
            if (rest >= StationLength)
            {
                whole++;
                rest = Math.Round(rest - StationLength, decimals, MidpointRounding.AwayFromZero);
            }
            if (overrideUnitLengthStation && unitStationLength > 0.0 && unitStationLength < StationLength)
            {
                while (rest - unitStationLength >= 0.0)
                {
                    whole++;
                    rest = Math.Round(rest - unitStationLength, decimals, MidpointRounding.AwayFromZero);
                }
            }
            string numberFormat = "F" + decimals.ToString(CultureInfo.InvariantCulture);
            if (delimited != 0)
            {
                string restText = rest.ToString(numberFormat, CultureInfo.InvariantCulture);
                int width = decimals > 0 ? 3 + decimals : 2;
                formatted = sign + whole.ToString("F0", CultureInfo.InvariantCulture) + "+" + restText.PadLeft(width, '0');
            }
            else
            {
                formatted = sign + (whole * StationLength + rest).ToString(numberFormat, CultureInfo.InvariantCulture);
            }
        }
    }
}
