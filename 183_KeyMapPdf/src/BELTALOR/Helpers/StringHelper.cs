/*
 * String utilities: saving and loading files, null-aware string comparison with optional trimming,
 * case folding and * wildcards, a filename matcher built on that comparison, and lenient number
 * parsing that falls back to zero. CompareFilename splits both names at their last dot and sends
 * the extension pair, then the base-name pair, through the five-argument Compare, which every
 * shorter Compare overload forwards to. GetValidDouble, GetValidInt16 and GetValidInt32 screen
 * input with IsNumeric before converting it.
 */
using System;
using Bentley.Interop.MicroStationDGN;


namespace BELTALOR.Helpers
{
    class StringHelper
    {
        internal StringHelper()
        {
        }

        /// <summary>
        /// Writes the text plus a line terminator and swallows any I/O exception; unlike SaveToFile
        /// below, a failure here is silent.
        /// </summary>
        internal static void Save(String string_to_save, String fullfilepath)
        {
            try
            {
                System.IO.FileInfo objFile = new System.IO.FileInfo(fullfilepath);
                System.IO.StreamWriter objStreamReader;

                objStreamReader = objFile.CreateText();
                objStreamReader.WriteLine(string_to_save);
                objStreamReader.Flush();
                objStreamReader.Close();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Names are compared without trimming and case-insensitively, extension and base name
        /// separately, and either argument may hold * wildcards.
        /// </summary>
        internal static Boolean CompareFilename(String filename, String compareTo)
        {
            // Two nulls count as equal; exactly one null counts as unequal.
            if (filename == null && compareTo == null)
            {
                return true;
            }
            else if (compareTo == null || filename == null)
            {
                return false;
            }
            
            
            String f = "";
            String f_ext = "";

            // Splits at the last dot, so "a.b.dgn" gives base "a.b" and extension "dgn"; with no
            // dot the extension stays empty and must then match an empty one.
            int i = filename.LastIndexOf(".");
            if (i >= 0)
            {
                f_ext = filename.Substring(i);
                f = filename.Substring(0,i);
            }
            else
            {
                f = filename;
            }
            f_ext = f_ext.TrimStart(new char[]{'.'});

            
            


            String c = compareTo;
            String c_ext = "";

            i = compareTo.LastIndexOf(".");
            if (i >= 0)
            {
                c_ext = compareTo.Substring(i);
                c = compareTo.Substring(0, i);
            }
            else
            {
                c = compareTo;
            }
            c_ext = c_ext.TrimStart(new char[] { '.' });

            // A pattern with no extension that ends in * matches any extension: "map*" against
            // "map1.dgn" gives c_ext "*", which matches "dgn", and "map*" then matches "map1".
            if (c_ext.Length <= 0)
            {
                if (c.EndsWith("*"))
                {
                    c_ext = "*";
                }
            }


            if (StringHelper.Compare(f_ext, c_ext, false, false, true))
            {
                if (StringHelper.Compare(f, c, false, false, true))
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// The shorter overloads default to trimming, case-insensitive and no wildcards, each
        /// fixing whatever arguments it does not take.
        /// </summary>
        internal static Boolean Compare(String in1, String in2)
        {
            return Compare(in1, in2, true, false, false);
        }
        internal static Boolean Compare(String in1, String in2, Boolean trim_both)
        {
            return Compare(in1, in2, trim_both, false, false);
        }
        internal static Boolean Compare(String in1, String in2, Boolean trim_both, Boolean case_sensitive)
        {
            return Compare(in1, in2, trim_both, case_sensitive, false);
        }
        /// <summary>
        /// A null matches only another null. Wildcard matching applies only when exactly one side
        /// holds a *; if both sides or neither do, the strings are compared literally after the
        /// optional trim and upper-casing.
        /// </summary>
        internal static Boolean Compare(String in1, String in2, Boolean trim_both, Boolean case_sensitive, Boolean use_wildcards)
        {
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
                else
                {
                    if (trim_both)
                    {
                        in1 = in1.Trim();
                        in2 = in2.Trim();
                    }
                    if (!case_sensitive)
                    {
                        in1 = in1.ToUpper();
                        in2 = in2.ToUpper();
                    }
                    while (use_wildcards)
                    {
                        int pos1 = in1.IndexOf("*");
                        int pos2 = in2.IndexOf("*");
                        if ((pos1 < 0) && (pos2 < 0))
                        {
                            use_wildcards = false;
                            continue;
                        }
                        if ((pos1 >= 0) && (pos2 >= 0))
                        {
                            use_wildcards = false;
                            continue;
                        }
                        // The side holding the * is moved into in1, so the rest of the method
                        // treats in1 as the pattern and in2 as the text.
                        if (pos2 >= 0)
                        {
                            //swap!
                            String temp = in1;
                            in1 = in2;
                            in2 = temp;
                            //now get out
                            break;
                        }
                        break;
                    }
                    if (!use_wildcards)
                    {
                        if (in1 == in2)
                            return true;
                        return false;
                    }
                    if (in1 == "*")
                    {
                        return true;
                    }

                    // Unless the pattern starts or ends with *, its first piece is anchored at the
                    // start of the text and its last piece at the end. Every non-empty piece must
                    // then be found in order, each search starting after the previous hit; e.g.
                    // "A*C" against "ABC" splits into "A" and "C", both anchors hold, and "C" is
                    // found at 2 after "A" at 0.
                    String[] in1_parts = in1.Split(new char[]{'*'});
                    if (!in1.StartsWith("*"))
                    {
                        if (!in2.StartsWith(in1_parts[0]))
                        {
                            return false;
                        }
                    }
                    if (!in1.EndsWith("*"))
                    {
                        if (!in2.EndsWith(in1_parts[in1_parts.Length-1]))
                        {
                            return false;
                        }
                    }
                    int start_position = 0;
                    foreach (String str in in1_parts)
                    {
                        if (str != null && str.Length > 0)
                        {
                            int index = in2.IndexOf(str,start_position);
                            if (index < 0)
                            {
                                return false;
                            }
                            else
                            {
                                start_position = index + str.Length;
                            }
                        }
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// Writes the text exactly, with no added line terminator, creating or overwriting the
        /// file; exceptions reach the caller.
        /// </summary>
        internal static void SaveToFile(String string_to_save, String textfile_fullpath)
        {
            System.IO.FileInfo objFile = new System.IO.FileInfo(textfile_fullpath);
            System.IO.StreamWriter objStreamWriter;
            objStreamWriter = objFile.CreateText();
            objStreamWriter.Write(string_to_save);
            objStreamWriter.Flush();
            objStreamWriter.Close();
        }

        /// <summary>
        /// Returns the whole file as one string; a missing or unreadable file throws to the caller.
        /// </summary>
        internal static String ReadFromFile(String textfile_fullpath)
        {
            string result = "";
            System.IO.FileInfo objFile = new System.IO.FileInfo(textfile_fullpath);
            System.IO.StreamReader objStreamReader;
            objStreamReader = objFile.OpenText();
            result = objStreamReader.ReadToEnd();

            objStreamReader.Close();
            return result;
        }

        /// <summary>
        /// Parse a double from string.
        /// </summary>
        /// <param name="s"></param>
        public static double GetValidDouble(string s)
        {
            try
            {
                if (!string.IsNullOrEmpty(s))
                {
                    if (IsNumeric(s))
                    {
                        return Convert.ToDouble(s);
                    }
                }
            }
            catch (Exception)
            {

            }

            return 0.0;
        }

        /// <summary>
        /// Text without '.' or ',' goes through Convert.ToInt16, so a whole number outside the
        /// Int16 range throws, is caught and gives 0. Text with '.' but no ',' is parsed in the
        /// invariant culture and truncated toward zero, so "12.7" gives 12 once IsNumeric accepts
        /// it. Text containing ',' uses the current culture.
        /// </summary>
        public static int GetValidInt16(string s)
        {
            try
            {
                if (s != string.Empty || s != null)
                {
                    if (IsNumeric(s))
                    {
                        if (!s.Contains(".") && !s.Contains(","))
                            return Convert.ToInt16(s);
                        else if (!s.Contains(","))
                            return (int)Convert.ToDouble(s, System.Globalization.CultureInfo.InvariantCulture);
                        else
                            return (int)Convert.ToDouble(s);
                    }
                }
            }
            catch (Exception)
            {

            }
            return 0;
        }
        /// <summary>
        /// Uses the same three-way parse as GetValidInt16, but converts to Int32 and has no
        /// try/catch, so an out-of-range whole number throws to the caller.
        /// </summary>
        public static Int32 GetValidInt32(string s)
        {
            if (s != string.Empty || s != null)
            {
                if (IsNumeric(s))
                {
                    if (!s.Contains(".") && !s.Contains(","))
                        return Convert.ToInt32(s);
                    else if (!s.Contains(","))
                        return (Int32)Convert.ToDouble(s, System.Globalization.CultureInfo.InvariantCulture);
                    else
                        return (Int32)Convert.ToDouble(s);
                }
            }
            return 0;
        }

        /// <summary>
        /// Boxed Int16, Int32, Int64, Decimal, Single, Double and Boolean count as numeric
        /// outright; DateTime and null never do. Anything else passes only if its text parses as a
        /// Double in the current culture.
        /// </summary>
        public static bool IsNumeric(object Expression) 
        { 
            if (Expression == null || Expression is System.DateTime)
                return false;

            if (Expression is Int16 || Expression is Int32 || Expression is Int64 || Expression is Decimal || Expression is Single || Expression is Double || Expression is Boolean)
                return true;

            try
            {
                if (Expression is string)
                    Double.Parse(Expression as string);
                else
                    Double.Parse(Expression.ToString()); 

                return true;
            }
            catch
            {
            }

            return false; 

        }
    }
}
