using System;

namespace BRIVABEX.Helpers
{
    internal class StringHelper
    {
        internal StringHelper()
        {
        }

        /// <summary>
        /// Writes the text plus a line break and replaces any existing file. Any failure is
        /// swallowed and nothing is reported.
        /// </summary>
        internal static void Save(string string_to_save, string fullfilepath)
        {
            try
            {
                System.IO.StreamWriter writer;
                System.IO.FileInfo fileinfo = new System.IO.FileInfo(fullfilepath);
                writer = fileinfo.CreateText();
                writer.WriteLine(string_to_save);
                writer.Flush();
                writer.Close();
            }
            catch { }
        }


        /// <summary>
        /// Splits each name at its last dot into a base and an extension, then compares both parts
        /// ignoring case, with '*' allowed in either part. Two nulls match, and a null compareTo
        /// never matches.
        /// </summary>
        internal static bool CompareFilename(string filename, string compareTo)
        {
            string filename_with_ext = filename;
            string compareTo_with_ext = compareTo;

            if ((filename == null) && (compareTo == null))
            {
                return true;
            }
            if (compareTo == null || filename == null)
            {
                return false;
            }

            string filename_noExt = "";
            string filename_ext = "";
            string compareTo_noExt = "";
            string compareTo_ext = "";

            //get last dot - compares from end of string for dot, so doesnt mind second dot in [20S.DF.]

            int dot_index = filename_with_ext.LastIndexOf(".");
            if (dot_index >= 0)
            {
                filename_ext = filename_with_ext.Substring(dot_index);
                filename_noExt = filename_with_ext.Substring(0, dot_index);
            }
            else
            {
                filename_noExt = filename_with_ext;
            }
            filename_ext = filename_ext.TrimStart('.');

            compareTo_noExt = compareTo_with_ext;
            compareTo_ext = "";

            dot_index = compareTo_with_ext.LastIndexOf(".");
            if (dot_index >= 0)
            {
                compareTo_ext = compareTo_with_ext.Substring(dot_index);
                compareTo_noExt = compareTo_with_ext.Substring(0, dot_index);
            }
            else
            {
                compareTo_noExt = compareTo_with_ext;
            }
            compareTo_ext = compareTo_ext.TrimStart('.');

            // A pattern with no extension that ends in '*' gets "*" as its extension, so it
            // matches any extension. For example, "S12*" against "S1234.DGN" compares "DGN" with
            // "*" and "S1234" with "S12*", and both match.
            if (compareTo_ext.Length <= 0)
            {
                if (compareTo_noExt.EndsWith("*"))
                {
                    compareTo_ext = "*";
                }
            }

            if (Compare(filename_ext, compareTo_ext, false, false, true) && Compare(filename_noExt, compareTo_noExt, false, false, true))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        internal static bool Compare(string in1, string in2)
        {
            return Compare(in1, in2, true, false, false);
        }

        internal static bool Compare(string in1, string in2, bool trim_both)
        {
            return Compare(in1, in2, trim_both, false, false);
        }

        internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive)
        {
            return Compare(in1, in2, trim_both, case_sensitive, false);
        }

        /// <summary>
        /// Nulls match only each other. Trimming is optional. Case is ignored by upper-casing both
        /// strings. With wildcards on, '*' may appear in only one of the two strings.
        /// </summary>
        internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive, bool use_wildcards)
        {
            if (in1 == null)
            {
                if (in2 == null)
                {
                    return true;
                }
                return false;
            }

            if (in2 == null)
            {
                return false;
            }

            if (trim_both)
            {
                in1 = in1.Trim();
                in2 = in2.Trim();
            }


            if (case_sensitive == false)
            {
                in1 = in1.ToUpper();
                in2 = in2.ToUpper();
            }


            // The loop body runs at most once. The loop exists only so that break can leave the
            // wildcard setup.
            while (use_wildcards)
            {
                int asterisk_index_in1 = in1.IndexOf("*");
                int asterisk_index_in2 = in2.IndexOf("*");


                if ((asterisk_index_in1 < 0) && (asterisk_index_in2 < 0))
                {
                    use_wildcards = false;
                    break;
                }


                //SECOND TEST MUST NOT BE REPLACED WITHT THE FASTER TEST BEFORE DOING THE WILDCARD VALIDATION

                if ((asterisk_index_in1 >= 0) && (asterisk_index_in2 >= 0))
                {
                    // When both strings contain '*', they are compared literally and no wildcard
                    // expansion is done.
                    use_wildcards = false;
                    break;
                }

                if (asterisk_index_in2 < 0)  //asterisk must be in in2
                {
                    break;  //EXIT WHILE TO CONTINUE IN LOGIC
                }


                // After the swap, the pattern is always in in1 and the plain text in in2.
                string tmp = in1;  //switch [in1] and [in2]
                in1 = in2;
                in2 = tmp;
                break; //EXIT WHILE TO CONTINUE IN LOGIC

            } //NOTE: EXIT OF while LOOP POINTS FROM HERE ^



            if (!use_wildcards)
            {
                if (in1 == in2)
                {
                    return true;
                }
                return false;
            }



            //built in string comparison doesnt support wildcards
            if (in1 == "*")
            {
                return true;
            }

            // The first and last pieces anchor the start and the end. For example, "AB*CD" splits
            // into "AB" and "CD", and in2 must start with "AB" and end with "CD".
            string[] wildcard_in1 = in1.Split('*');
            if ((in1.StartsWith("*") == false) && (in2.StartsWith(wildcard_in1[0]) == false))
            {
                return false; //not eqaul at start of string
            }
            if ((in1.EndsWith("*") == false) && (in2.EndsWith(wildcard_in1[wildcard_in1.Length - 1]) == false))
            {
                return false; //not eqaul at end of string
            }

            //if here , in1 and in2 matches at the start to where the wildcard starts, and match at the end  /there is no guarantee that they are equal to exact length
            // example [*LIST.DGN] [S1234LIST.DGN]  .. NEW LIST.DGN would satisfy this so far
            //so we must check that the components between the astrisks are also equal  / walk down the [in2] by constant reducation using IndexOf


            int index = 0;
            foreach (string st in wildcard_in1)
            {
                if ((st == null) || (st.Length <= 0))
                {
                    continue;  //example [*LIST.DGN] would split into "","LIST.DGN"
                }

                // Pieces must occur in order, and each search starts after the end of the previous
                // match. "A*A" against "A" passes both anchor checks but fails here, because the
                // second "A" is searched for from index 1.
                int nextIndex = in2.IndexOf(st, index);
                if (nextIndex < 0)
                {
                    return false; //doesnt contain this string element at the next search location
                }
                index = nextIndex + st.Length;  //NOTE:FOLLOWING ITERATION LOCATION IS THE END OF THIS MATCH: FORWARD MATCHING ITERATION MATH,not reverse comparison iteration
            }

            return true; //if here, then inside test was positive along [in2]


        }


        /// <summary>
        /// Writes the text exactly as given, with no trailing line break. Unlike Save, exceptions
        /// reach the caller.
        /// </summary>
        internal static void SaveToFile(string string_to_save, string textfile_fullpath)
        {
            System.IO.StreamWriter sw;
            System.IO.FileInfo fi = new System.IO.FileInfo(textfile_fullpath);
            sw = fi.CreateText();
            sw.Write(string_to_save);
            sw.Flush();
            sw.Close();

            sw = null;
            fi = null;
        }


        /// <summary>
        /// Reads the whole file as text. Throws if the file cannot be opened.
        /// </summary>
        internal static string ReadFromFile(string textfile_fullpath)
        {
            string s = "";

            System.IO.FileInfo fi = new System.IO.FileInfo(textfile_fullpath);
            System.IO.StreamReader sr = fi.OpenText();

            s = sr.ReadToEnd();
            sr.Close();

            sr = null;
            fi = null;

            return s;
        }
    }
}
