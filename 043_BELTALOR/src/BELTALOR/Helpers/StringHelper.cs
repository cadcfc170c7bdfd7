using System;
using System.Globalization;
using System.IO;

namespace BELTALOR.Helpers
{
    internal partial class StringHelper
    {
        internal StringHelper()
        {
        }
#region FileIO

        internal static void Save(string string_to_save, string fullfilepath)
        {
           try
            {
                FileInfo file = new FileInfo(fullfilepath);
                // CreateText overwrites any existing file; all errors are swallowed.
                StreamWriter sw = file.CreateText();
                sw.WriteLine(string_to_save);
                sw.Flush();
                sw.Close();
            }
            catch
            {
                //Do nothing.
            }
        }


        #endregion
        #region Filename Comparison

        /// <summary>
        /// Compares filenames. Filename can have extensions.
        /// CompareTo filename can also have * at the end of the filename, 
        /// and * for extension.
        /// </summary>
        /// <param name="filename">Filename, path or not.</param>
        /// <param name="compareTo">Filename, path or not. Last character is allowed to be * to indicate any.</param>
        /// <returns>True if compare succeeds, false otherwise.</returns>
        internal static bool CompareFilename(string filename, string compareTo)
        {
            // Two nulls match; one null alone does not.
            if (filename == null)
            {
                if (compareTo == null)
                {
                    return true;
                }
            }
            
            if( compareTo == null || filename == null)
            {
                return false;
            }

            // Separate extensions.
            string filename_ext = "";
            string filename_base = "";
            // Only the last dot splits off the extension, so "a.b.c" has base "a.b" and extension
            // "c".
            int i = filename.LastIndexOf(".");
            if( i >= 0 )
            {
                filename_ext = filename.Substring(i);
                filename_base = filename.Substring(0, i);
            }
            else
            {
                filename_base = filename;
            }

            filename_ext = filename_ext.TrimStart(new char[] { '.' });

            string compareTo_base = compareTo;
            string compareTo_ext = "";
            i = compareTo.LastIndexOf(".");
            if( i >= 0 )
            {
                compareTo_ext = compareTo.Substring(i);
                compareTo_base = compareTo.Substring(0, i);
            }
            else
            {
                compareTo_base = compareTo;
            }

            compareTo_ext = compareTo_ext.TrimStart(new char[] { '.' });

            // A pattern like "abc*" with no extension is treated as "abc*.*", so it matches files
            // with any extension.
            if( compareTo_ext.Length <= 0 )
            {
                // It is valid to starts with * with empty extensions.
                if( compareTo_base.EndsWith("*") )
                {
                    compareTo_ext = "*";
                }
            }

            // Have to compare both bases and extensions.
            if( Compare (filename_ext, compareTo_ext, false, false, true) )
            {
                if( Compare (filename_base, compareTo_base, false, false, true) )
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// String comparison.
        /// </summary>
        /// <param name="in1">String 1</param>
        /// <param name="in2">String 2</param>
        /// <returns>True if matches, false otherwise.</returns>
        /// <remarks>The input strings will be trimmed and made upper case for comparison. No wildcards.</remarks>
        internal static bool Compare(string in1, string in2)
        {
            // This overload trims, ignores case and uses no wildcards.
            return Compare( in1, in2, true, false, false);
        }

        /// <summary>
        /// String comparison.
        /// </summary>
        /// <param name="in1">String 1</param>
        /// <param name="in2">String 2</param>
        /// <param name="trim_both">True to trim, False to not.</param>
        /// <returns>True if matches, false otherwise.</returns>
        /// <remarks>The input strings will be trimmed and made upper case for comparison. No wildcards.</remarks>
        internal static bool Compare(string in1, string in2, bool trim_both)
        {
            return Compare(in1, in2, trim_both, false, false);
        }

        /// <summary>
        /// String comparison.
        /// </summary>
        /// <param name="in1">String 1</param>
        /// <param name="in2">String 2</param>
        /// <param name="trim_both">True to trim, False to not.</param>
        /// <param name="case_sensitive">True to compare by case, False to ignore case differences.</param>
        /// <returns>True if matches, false otherwise.</returns>
        /// <remarks>No wildcards.</remarks>
        internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive)
        {
            return Compare(in1, in2, trim_both, case_sensitive, false);
        }

        /// <summary>
        /// String comparison.
        /// </summary>
        /// <param name="in1">String 1</param>
        /// <param name="in2">String 2</param>
        /// <param name="trim_both">True to trim, False to not.</param>
        /// <param name="case_sensitive">True to compare by case, False to ignore case differences.</param>
        /// <param name="use_wildcards">True to allow for wildcard characters in comparison, False to not</param>
        /// <returns>True if matches, false otherwise.</returns>
        /// <remarks>
        /// Supported wildcard is *, when prefixed, appended, or in-between strings.
        /// Example: input is abcde, wildcard strings that will match are:
        ///     abcde*, *e, *cde*, abc*de.
        ///     
        /// Supported wildcards also apply to the input string (when compared against the wildcard string.
        /// </remarks>
        internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive, bool use_wildcards)
        {
            // Two nulls count as equal; exactly one null never matches.
            if (in1 == null)
            {
                if (in2 == null)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                if (in2 == null)
                {
                    return false;
                }
            }

            if (trim_both)
            {
                in1 = in1.Trim();
                in2 = in2.Trim();
            }

            // Case folding uses the current culture's upper-case rules.
            if (!case_sensitive)
            {
                in1 = in1.ToUpper();
                in2 = in2.ToUpper();
            }

            while (use_wildcards)
            {
                int i1 = in1.IndexOf("*");
                int i2 = in2.IndexOf("*");
                if (i1 < 0 && i2 < 0)
                {
                    // If wildcards are not present at all, simply do string comparison.
                    use_wildcards = false;
                    break;
                }
                // When both strings contain *, they are compared literally, so "a*" only equals
                // "a*".
                if (i1 >= 0 && i2 >= 0)
                {
                    // Cannot compare if both have wildcards.
                    use_wildcards = false;
                    break;
                }

                // At this point, one and only one of the strings have the * in them.
                // The * must always be in in1.
                if (i2 >= 0)
                {
                    // Swap names so that the * is always in in1.
                    string s = in1;
                    // After the swap, in1 is always the pattern and in2 the plain text.
                    in1 = in2;
                    in2 = s;
                }

                break;
            }

            if (!use_wildcards)
            {
                // Simple comparison.
                if (in1 == in2)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }

            // A lone * matches anything, including an empty string.
            if (in1 == "*")
            {
                // Special case that will always return true regardless of inputs.
                return true;
            }

            // Wildcards handling begins here...
            string[] wc = in1.Split(new char[] { '*' });

            if (!in1.StartsWith("*"))
            {
                // First name does not start with a wildcard, so the second one has to match the beginning.
                if (!in2.StartsWith(wc[0]))
                {
                    return false;
                }
            }

            if (!in1.EndsWith("*"))
            {
                // First name does not end with a wildcard, so the second one has to match the end.
                if (!in2.EndsWith(wc[wc.Length - 1]))
                {
                    return false;
                }
            }

            int search_index = 0;
            foreach (string s in wc)
            {
                if (s == null || s.Length <= 0)
                {
                    continue;
                }

                // Pieces are found in order, each after the end of the previous match, so "a*b"
                // fails on "ba".
                int index = in2.IndexOf(s, search_index);
                if (index < 0)
                {
                    // No match found for current substring.
                    return false;
                }

                search_index = index + s.Length;
            }

            return true;
        }
#endregion
#region FileSystem

        internal static void SaveToFile (string string_to_save, string textfile_fullpath)
        {
            FileInfo file = new FileInfo(textfile_fullpath);
            StreamWriter sw = file.CreateText();
            // Write adds no line break, unlike Save above, and errors here propagate to the
            // caller.
            sw.Write(string_to_save);
            sw.Flush();
            sw.Close();

            sw = null;
            file = null;
        }

        internal static string ReadFromFile (string textfile_fullpath)
        {
            string temp = "";

            FileInfo file = new FileInfo(textfile_fullpath);
            StreamReader sr = file.OpenText();
            // The file is read with OpenText's UTF-8 decoding; a missing file throws.
            temp = sr.ReadToEnd();
            sr.Close();
            sr = null;
            file = null;

            return temp;
        }

        #endregion

        #region Cast / Conversion

        /// <summary>
        /// converts input string value to Double object
        /// </summary>
        /// <param name="s">string</param>
        /// <returns>double</returns>
        public static double GetValidDouble(string s)
        {
            try
            {
                // Null, empty or non-numeric input gives 0.0 instead of an exception.
                if (!string.IsNullOrEmpty(s) && IsNumeric(s))
                    return Convert.ToDouble(s);
            }
            catch( Exception)
            {
            }

            return 0.0;

        }

        /// <summary>
        /// converts input string value to int16 object
        /// </summary>
        /// <param name="s">string</param>
        /// <returns></returns>
        public static int GetValidInt16(string s)
        {
            try
            {
                if (s != string.Empty || s != null)
                {
                    if (IsNumeric(s))
                        if (!s.Contains(".") && !s.Contains(","))
                            return Convert.ToInt16(s);
                        else if (!s.Contains(","))
                            return (int)Convert.ToDouble(s, CultureInfo.InvariantCulture);
                        else
                            return (int)Convert.ToDouble(s);

                }
            }
            catch (Exception)
            {
            }
            return 0;
        }

        /// <summary>
        /// converts input string value to int32 object
        /// </summary>
        /// <param name="s">string</param>
        /// <returns></returns>
        public static int GetValidInt32(string s)
        {
            try
            {
                if (s != string.Empty || s != null)
                {
                    if (IsNumeric(s))
                        if (!s.Contains(".") && !s.Contains(","))
                            return Convert.ToInt32(s);
                        else if (!s.Contains(","))
                            return (Int32)Convert.ToDouble(s, CultureInfo.InvariantCulture);
                        else
                            return (Int32)Convert.ToDouble(s);
                }
            }
            catch (Exception)
            {
            }

            return 0;
        }

        public static bool IsNumeric(object Expression)
        { 
            if(Expression == null || Expression is DateTime)
                return false;

            // Boolean values count as numeric here.
            if (Expression is Int16 || Expression is Int32 || Expression is Int64 || Expression is Decimal || Expression is Single || Expression is Double || Expression is Boolean)
                return true;

            try
            {
                // Parsing follows the current culture, so whether "1,5" is numeric depends on it.
                if(Expression is string )
                    Double.Parse(Expression as string);
                else
                    Double.Parse(Expression.ToString());

                    return true;
            }
            catch {} // just dismiss errors but return false
            return false;
        }
        #endregion
    }
}
