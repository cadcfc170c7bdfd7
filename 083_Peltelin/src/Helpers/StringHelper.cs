/*
 * Static string utilities: an equality test with optional trimming, case folding and '*' wildcards
 * in one operand; a filename matcher that applies that test separately to base name and extension;
 * and a shortener that replaces middle directories of a rooted path with "..." so it fits a
 * length.
 */
using System;

namespace Peltelin.Helpers
{
    public class StringHelper
    {
        /// <summary>
        /// Returns true when both are null and false when only one is. Otherwise it splits each
        /// string at its last dot and requires both the name and the extension to match, ignoring
        /// case but not surrounding spaces; either side may carry the wildcards.
        /// </summary>
        public static bool CompareFilename(string filename, string compareTo)
        {
            if (filename == null && compareTo == null)
                return true;
            else if (compareTo == null || filename == null)
                return false;

            string filenameOnly = "", filenameExtension = "";
            int index = filename.LastIndexOf(".");
            if (index >= 0)
            {
                filenameExtension = filename.Substring(index);
                filenameOnly = filename.Substring(0, index);
            }
            else
            {
                filenameOnly = filename;
            }
            // A trailing dot leaves an empty extension, so "a." matches "a" but not "a.txt".
            filenameExtension = filenameExtension.TrimStart('.');

            string name = compareTo;
            string extension = "";
            index = compareTo.LastIndexOf(".");
            if (index >= 0)
            {
                extension = compareTo.Substring(index);
                name = compareTo.Substring(0, index);
            }
            else
            {
                name = compareTo;
            }
            extension = extension.TrimStart('.');
            // A pattern with no dot that ends in '*', such as "rep*", gets extension "*" so any
            // extension matches. For "report.dgn" this compares "DGN" with "*" and "REPORT" with
            // "REP*", and both are true.
            if (extension.Length <= 0 && name.EndsWith("*"))
            {
                extension = "*";
            }

            if (Compare(filenameExtension, extension, false, false, true) && Compare(filenameOnly, name, false, false, true))
                return true;
            else
                return false;
        }

        public static bool Compare(string in1, string in2)
        {
            return Compare(in1, in2, true, false, false);
        }
        public static bool Compare(string in1, string in2, bool trim_both)
        {
            return Compare(in1, in2, trim_both, false, false);
        }
        public static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive)
        {
            return Compare(in1, in2, trim_both, case_sensitive, false);
        }
        /// <summary>
        /// Null equals only null. Trimming happens before upper-casing. Wildcards apply only when
        /// exactly one operand contains '*'; otherwise an exact comparison follows, so "A*" vs "A*"
        /// is true but "A*" vs "*" is compared literally and is false.
        /// </summary>
        public static bool Compare(string in1, string in2, bool trim_both, bool case_sensitive, bool use_wildcards)
        {
            if (in1 == null)
            {
                if (in2 == null)
                    return true;
                else
                    return false;
            }
            else if (in2 == null)
            {
                return false;
            }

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

            if (use_wildcards)
            {
#pragma warning disable 0162
                // Every path through the loop body ends in a break, so it runs once; the branches
                // just pick one of three outcomes.
                while (true)
                {
                    int in1_asterisk = in1.IndexOf("*");
                    int in2_asterisk = in2.IndexOf("*");
                    if (in1_asterisk < 0 && in2_asterisk < 0)
                    {
                        use_wildcards = false;
                        break;
                    }
                    else if (in1_asterisk >= 0 && in2_asterisk >= 0)
                    {
                        use_wildcards = false;
                        break;
                    }
                    else if (in2_asterisk >= 0)
                    {
                        // After the swap in1 is always the pattern and in2 the plain text.
                        string temp = in1;
                        in1 = in2;
                        in2 = temp;
                    }
                    break;
                }
#pragma warning restore 0162
            }

            if (!use_wildcards)
            {
                if (in1 == in2)
                    return true;
                else
                    return false;
            }
            if (in1 == "*")
                return true;

            // Splitting "AB*CD" gives ["AB","CD"]. A pattern that does not start with '*' must
            // start the text with the first piece, and one that does not end with '*' must end the
            // text with the last piece.
            string[] sections = in1.Split('*');
            if (!in1.StartsWith("*") && !in2.StartsWith(sections[0]))
                return false;
            else if (!in1.EndsWith("*") && !in2.EndsWith(sections[sections.Length - 1]))
                return false;

            int loc = 0;
            foreach (string section in sections)
            {
                if (section != null && section.Length > 0)
                {
                    // Each non-empty piece must occur after the end of the previous match, so
                    // "A*B" matches "AXB", while pieces can neither overlap nor appear out of
                    // order.
                    int new_loc = in2.IndexOf(section, loc);
                    if (new_loc < 0)
                        return false;
                    loc = new_loc + section.Length;
                }
            }

            return true;
        }

        /// <summary>
        /// Paths that are not rooted are returned unchanged. Otherwise the directory is cut back to
        /// a backslash so that directory, "...", separator and filename fit max_chars:
        /// C:\proj\sub\deep\file.dgn with 20 gives chars_avail 11 and C:\proj\...\file.dgn, exactly
        /// 20 characters.
        /// </summary>
        public static string TruncatePath(string full_path, int max_chars)
        {
            if (!System.IO.Path.IsPathRooted(full_path))
            {
                return full_path;
            }
            string filename = System.IO.Path.GetFileName(full_path);
            string directory = System.IO.Path.GetDirectoryName(full_path);
            string truncated = "";
            int chars_avail = max_chars - filename.Length - 1;
            if (directory.Length > chars_avail)
            {
                int k;
                // The scan starts three characters early to leave room for "...". If no backslash
                // is found, the directory is dropped and the result is a backslash plus the
                // filename; the filename itself is never shortened, so the result can exceed
                // max_chars.
                for (k = chars_avail - 3; k >= 0; k--)
                {
                    if (directory.Substring(k, 1).ToString() == "\\")
                    {
                        truncated = directory.Substring(0, (k + 1)).ToString() + "...";
                        break;
                    }
                }
            }
            else
            {
                truncated = directory;
            }

            truncated += "\\";
            truncated += filename;
            return truncated;
        }
    }
}
