// Stand-in for the host's line style table (Bentley.DgnPlatformNET.LineStyleManager): the stand-in knows the eight
// standard styles 0-7 only, named by their number; any other name is a style the file does not hold and gets a
// number above 7 (int.MaxValue), which no standard style has.
using System.Globalization;

namespace Bentley.DgnPlatformNET
{
    public static class LineStyleManager
    {
        public static int GetNumberFromName(string name, DgnFile dgnFile)
        {
            int number;
            if (int.TryParse((name ?? string.Empty).Trim(), NumberStyles.None, CultureInfo.InvariantCulture, out number) && number <= 7)
                return number;
            return int.MaxValue;
        }

        public static string GetStringFromNumber(int number, DgnFile dgnFile)
        {
            return number >= 0 && number <= 7 ? number.ToString(CultureInfo.InvariantCulture) : string.Empty;
        }
    }
}
