using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

/// <summary>
/// Helper methods related to Regular Expressions
/// </summary>
/// <remarks>None</remarks>

namespace BELTALOR.Helpers
{
    /// <summary>
    /// Helper class for RegEx searches
    /// </summary>
    /// <remarks>None</remarks>
    public static class BBRegEx
    {
        /// <summary>
        /// Returns all the strings that match a regular expression.
        /// </summary>
        /// <param name="input">String to search</param>
        /// <param name="pattern">Regex pattern to search for.</param>
        /// <param name="transform_match">A method that takes a string and spits out a string. 
        /// This is used to transform the string or take additional processing steps.</param>
        /// <returns>Array of all the strings that match the regular expression.</returns>
        /// <remarks>None</remarks>
        public static string[] Matches(string input, string pattern, Func<string, string> transform_match)
        {
            // Matches are taken left to right and do not overlap.
            MatchCollection matches = Regex.Matches(input, pattern);
            List<string> results = new List<string>();

            foreach (Match match in matches)
            {
                string temp = match.Value;
                // A null transform leaves each match as found.
                if( transform_match != null )
                    temp = transform_match(temp);

                // Empty results, whether from the match or the transform, are dropped, so the
                // array can be shorter than the match count.
                if (temp != null && temp != "")
                    results.Add(temp);
            }
            return results.ToArray();
        }

        /// <summary>
        /// Returns all the strings that match a regular expression.
        /// </summary>
        /// <param name="input">String to search</param>
        /// <param name="pattern">Regex pattern to search for.</param>
        /// <returns>Array of all the strings that match the regular expression.</returns>
        /// <remarks>None</remarks>
        public static string[] Matches(string input, string pattern)
        {
            return BBRegEx.Matches(input, pattern, null);
        }

    }
}
