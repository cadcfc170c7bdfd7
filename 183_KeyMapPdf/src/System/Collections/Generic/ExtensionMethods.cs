/*
 * Adds a Sum extension that concatenates the selector's string for each item in order, returning
 * "" for a null or empty sequence; e.g. [1,2,3] with x => x + "," gives "1,2,3,".
 */
using System;
using System.Collections.Generic;

namespace System.Collections.Generic
{
    public static class ExtensionMethods
    {
        public static string Sum<T>(this IEnumerable<T> input, Func<T, string> selector)
        {
            if (input == null)
            {
                return "";
            }
            string result = "";
            foreach (var item in input)
            {
                result += selector(item);
            }
            return result;
        }
    }
}
