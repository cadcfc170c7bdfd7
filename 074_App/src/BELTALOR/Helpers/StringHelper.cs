/*
 * String utilities: case-insensitive filename matching with '*' wildcards, a general Compare with
 * trim, case and wildcard options, and plain text-file save and read. CompareFilename splits both
 * names at their last period and matches the extension and the base separately through the
 * wildcard Compare. Save swallows write errors, while SaveToFile and ReadFromFile let file
 * exceptions reach the caller. SaveToFile writes the text exactly as given, whereas Save adds a
 * line terminator.
 */
using System;
using System.IO;

namespace BELTALOR.Helpers
{
    class StringHelper
    {
        internal StringHelper()
        {

        }
        internal static void Save(string string_to_save, string fullfilepath)
        {
            try
            {
                FileInfo f = new FileInfo(fullfilepath);
                var s = f.CreateText();

                s.WriteLine(string_to_save);
                s.Flush();
                s.Close();
            }
            catch
            {

            }
        }
        internal static bool CompareFilename(string filename, string compareTo)
        {
            // Two nulls match, and exactly one null fails at the next check.
            if (filename == null)
            {
                if (compareTo == null)
                {
                    return true;
                }
            }
            if (compareTo == null || filename == null)
            {
                return false;
            }

            string fn_base = "";
            string fn_ext = "";
            //split filename into base and extension
            int idxPeriod = filename.LastIndexOf(".");
            if (idxPeriod >= 0)
            {
                fn_ext = filename.Substring(idxPeriod);
                fn_base = filename.Substring(0, idxPeriod);
            }
            else
            {
                fn_base = filename;
            }
            // The extension is kept without its period, so a.txt gives base a and extension txt.
            fn_ext = fn_ext.TrimStart(new char[] { '.' });

            string compare_to_base = compareTo;
            string compare_to_ext = "";
            idxPeriod = compareTo.LastIndexOf(".");
            if (idxPeriod >= 0)
            {
                compare_to_ext = compareTo.Substring(idxPeriod);
                compare_to_base = compareTo.Substring(0, idxPeriod);
            }
            else
            {
                compare_to_base = compareTo;
            }
            compare_to_ext = compare_to_ext.TrimStart(new char[] { '.' });

            // A pattern with no extension that ends in '*' gets extension '*', so a* matches a.txt
            // and ab.dgn, while a pattern without a star, such as abc, still demands an empty
            // extension and so matches only abc.
            if (compare_to_ext.Length <= 0)
            {
                if (compare_to_base.EndsWith("*"))
                {
                    compare_to_ext = "*";
                }
            }

            // Matching ignores case but does not trim, so leading or trailing spaces count.
            if (Compare(fn_ext, compare_to_ext, false, false, true))
            {
                if (Compare(fn_base, compare_to_base, false, false, true))
                {
                    return true;
                }
            }

            return false;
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
        internal static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive, bool use_wildcards)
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
            else if (in2 == null)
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
                // This loop runs at most once and acts as a breakable if. Wildcards stay on only
                // when exactly one side contains '*', and that side is moved into in1 as the
                // pattern. If both sides or neither contain '*', the strings are compared
                // literally, so A* equals A* but A* does not match *A.
                for (; use_wildcards;)
                {
                    int idx_star_in1 = in1.IndexOf("*");
                    int idx_star_in2 = in2.IndexOf("*");
                    if (idx_star_in1 < 0 && idx_star_in2 < 0)
                    {
                        use_wildcards = false;
                        break;
                    }
                    if (idx_star_in1 >= 0 && idx_star_in2 >= 0)
                    {
                        use_wildcards = false;
                        break;
                    }
                    if (idx_star_in2 >= 0)
                    {
                        //swap
                        string temp = in1;
                        in1 = in2;
                        in2 = temp;
                    }
                    break;
                }

                if (!use_wildcards)
                {
                    if (in1 == in2)
                    {
                        return true;
                    }
                    return false;
                }
                if (in1 == "*")
                {
                    return true;
                }

                // Splitting on '*' yields the literal pieces, e.g. AB*CD*EF gives AB, CD and EF,
                // while *X gives an empty first piece.
                string[] wctokens = in1.Split(new char[] { '*' });

                // Anchored ends: without a leading star the text must start with the first piece,
                // and without a trailing star it must end with the last piece.
                if (!in1.StartsWith("*"))
                {
                    if (!in2.StartsWith(wctokens[0]))
                    {
                        return false;
                    }
                }
                if (!in1.EndsWith("*"))
                {
                    if (!in2.EndsWith(wctokens[wctokens.Length - 1]))
                    {
                        return false;
                    }
                }

                // All pieces must then appear in order without overlapping, each searched for from
                // just past the previous match. E.g. A*B*C against AXBYC finds A at 0, B at 2 and
                // C at 4, while AB*B against AB fails because the second B would overlap. Empty
                // pieces from doubled or edge stars are skipped.
                int pos = 0;
                foreach (string t in wctokens)
                {
                    if (t == null)
                        continue;
                    if (t.Length <= 0)
                        continue;
                    int idx = in2.IndexOf(t, pos);
                    if (idx < 0)
                    {
                        return false;
                    }
                    pos = idx + t.Length;
                }
                return true;
            }
        }
        internal static void SaveToFile(string string_to_save, string textfile_fullpath)
        {
            FileInfo t = new FileInfo(textfile_fullpath);
            StreamWriter w = t.CreateText();
            w.Write(string_to_save);
            w.Flush();
            w.Close();
            w = null;
            t = null;
        }

        /// <summary>
        /// Reads the whole file as text; a missing file throws to the caller.
        /// </summary>
        internal static string ReadFromFile(string textfile_fullpath)
        {
            string ret = "";
            FileInfo t = new FileInfo(textfile_fullpath);
            StreamReader r = t.OpenText();
            ret = r.ReadToEnd();
            r.Close();
            r = null;
            t = null;
            return ret;
        }
    }
}
