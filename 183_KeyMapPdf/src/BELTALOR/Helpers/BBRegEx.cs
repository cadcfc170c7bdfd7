/*
 * Collects regular-expression match texts into a string array in input order, passing each through
 * the optional transform and dropping any that come back null or empty; the two-argument overload
 * runs the same path with no transform.
 */
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace BELTALOR.Helpers
{
    public static class BBRegEx
    {
        public static string[] Matches(string input, string pattern, System.Func<string,string> transform_match)
        {
            MatchCollection matches = Regex.Matches(input, pattern);
            List<string> list = new List<string>();
            foreach (Match m in matches)
            {
                string list_item = m.Value;
                if (transform_match != null)
                {
                    list_item = transform_match(list_item);
                }
                // Empty texts are dropped with or without a transform, so a pattern that can match
                // zero characters adds nothing for those matches.
                if (list_item != null && list_item != "")
                {
                    list.Add(list_item);
                }
            }
            return list.ToArray();
        }

        public static string[] Matches(string input, string pattern)
        {
            return Matches(input, pattern, null);
        }
    }
}
