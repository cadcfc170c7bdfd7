/*
 * Static helpers that convert number text between culture-specific and invariant forms for
 * equations and XML. Parsing uses NumberStyles.Number with the invariant culture, which accepts a
 * sign, a point and comma thousands separators but no exponent, so "1e5" fails.
 */
using System;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;
using System.Globalization;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    public class FormattingHelper
    {
        public const string XmlNamespace = "OpenRoads";

        public static string FormatEquationForXml(string equation)
        {
            if (CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator != ".")
            {
                // Every occurrence of the current culture's currency decimal separator is
                // replaced. Where that separator is a comma, "0,5" becomes "0.5".
                return equation.Replace(CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator, ".");
            }
            else
            {
                return equation;
            }
        }

        public static bool CheckIfDouble(string param)
        {
            double dNum;
            return double.TryParse(param, NumberStyles.Number, CultureInfo.InvariantCulture, out dNum);
        }

        public static string FormatDoubleForXml(string num)
        {
            try
            {
                double newNum = Convert.ToDouble(num);
                return newNum.ToString(CultureInfo.InvariantCulture);
            }
            catch
            {
                return num;
            }
        }


        public static string FormatDoubleForXml(double num)
        {
            return num.ToString(CultureInfo.InvariantCulture);
        }

        public static bool CheckIfDoubleAndGetValue(string num, out double outNum)
        {
            return double.TryParse(num, NumberStyles.Number, CultureInfo.InvariantCulture, out outNum);
        }

        public static double ConvertToDouble(string num)
        {
            double dNum;
            // Text that does not parse yields 0, because TryParse sets its out value to 0 on
            // failure.
            double.TryParse(num, NumberStyles.Number, CultureInfo.InvariantCulture, out dNum);
            return dNum;
        }
    }
}
