/*
 * Converts text to doubles and back without throwing: text that does not parse becomes NaN, and
 * formatting shows NaN as a marker and other values rounded to three places.
 */
using System;


namespace Bentley.Services.Core.LinearReferencing
{
    internal static class PrivateExtensions
    {
        public static double ToDoubleSafely(this string text)
        {
            double result;
            return double.TryParse(text, out result) ? result : double.NaN;
        }

        public static string ToStringSafely(this double value)
        {
            return double.IsNaN(value) ? "<Invalid>" : Math.Round(value, 3, MidpointRounding.AwayFromZero).ToString();
        }

    }
}
