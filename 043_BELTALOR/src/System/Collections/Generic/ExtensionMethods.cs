/*
 * Adds a Sum overload that joins the strings the selector returns for each element, in enumeration
 * order.
 */
using System;
using System.Collections.Generic;

namespace System.Collections.Generic
{
    public static class ExtensionMethods
    {
        // selector metodu alan ekstra bir linq metodu yazildi
        public static string Sum<T>(this IEnumerable<T> input, Func<T, string> selector)
        {
            // A null sequence gives an empty string. A null selector throws on the first element.
            if (input == null) return "";

            string result = "";

            foreach (T t in input)
            {

                result += selector(t);
            }
            return result;

        }
    }
}
