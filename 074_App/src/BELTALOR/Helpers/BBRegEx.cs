/*
 * Returns each regex match of pattern in input as a string array, optionally passing every match
 * through transform_match first; results that are null or empty after the transform are dropped,
 * so the transform can also act as a filter.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace BELTALOR.Helpers
{
    public static class BBRegEx
    {
        public static string[] Matches(string input, string pattern, Func<string, string> transform_match)
        {
            MatchCollection m = System.Text.RegularExpressions.Regex.Matches(input, pattern);
            List<string> ret = new List<string>();
            foreach (Match match in m)
            {
                string val = match.Value;
                if (transform_match != null)
                    val = transform_match(val);
                if (val != null && val != "")
                    ret.Add(val);
            }
            return ret.ToArray();
        }
        public static string[] Matches(string input, string pattern)
        {
            return Matches(input, pattern, null);
        }
    }
}
