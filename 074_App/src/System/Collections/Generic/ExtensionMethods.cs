/*
 * Adds a Sum overload that concatenates the selector's string for each element in order; a null
 * sequence gives an empty string.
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
                return "";

            string ret = "";
            foreach(var cur in input)
            {
                ret += selector(cur);
            }
            return ret;
        }
    }
}
