/*
 * Path and text utilities: file-name suffix and extension edits that treat both slash kinds as
 * separators, regex match collection with an optional per-match transform, whole-file text reading
 * and writing, a wildcard-aware string comparison and a delimiter tokenizer. CompareFilename
 * splits both names at their last dot and sends name and extension separately through the
 * five-argument Compare, where a side holding '*' acts as the pattern. NextToken is called
 * repeatedly with the same index variable, which it moves past each piece it returns.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.IO;
using System.Text.RegularExpressions;

namespace BELTALOR.Helpers
{
    class FileSystemHelper
    {
        internal FileSystemHelper()
        {
        }

        /// <summary>
        /// Inserts the suffix before the extension, e.g. "C:\dir\report.xlsx" with "_v2" gives
        /// "C:\dir\report_v2.xlsx". A dot before the last slash belongs to a folder, so
        /// "C:\dir.old\file" becomes "C:\dir.old\file_v2".
        /// </summary>
        internal static string AppendSuffixToFileName(string fullpath, string filename_suffix)
        {
            string ofile = "";

            int pos = fullpath.LastIndexOf(".");
            // Slashes are normalized only to find the last separator; the returned path keeps the
            // caller's slashes.
            int slash_pos = fullpath.Replace("/", @"\").LastIndexOf(@"\");
            if (pos > slash_pos)
            {
                ofile = fullpath.Substring(0, pos);  // first part of string
                ofile += filename_suffix;
                ofile += fullpath.Substring(pos);  // extension
            }
            else
            {
                ofile = fullpath;
                ofile += filename_suffix;
            }
            return ofile;
        }

        internal static string ReplaceExtension(string filename, string new_extension)
        {
            // Assumes new extension includes leading "."

            string of = filename.Replace("/", @"\");
            int pos = of.LastIndexOf(".");
            int slash_pos = of.LastIndexOf(@"\");
            // Holds when the file-name part has no dot, including a path with no dot at all, so
            // the new extension is simply appended.
            if (pos <= slash_pos)
            {
                return filename + new_extension;
            }
            else
            {
                // Cuts the original string at its last dot, e.g. "a/b.txt" with ".csv" gives
                // "a/b.csv".
                of = filename.Substring(0, pos) + new_extension;
                return of;
            }
        }
    }

    public static class BBRegEx
    {
        /// <summary>
        /// Returns the text of each match, passed through transform_match when one is given. A null
        /// or empty result is left out, so the transform can also filter matches.
        /// </summary>
        public static string[] Matches(string input, string pattern, Func<string, string> transform_match)
        {
            // This can be used to return variations on matches e.g. with a certain prefix, etc.

            MatchCollection mc = Regex.Matches(input, pattern);

            List<string> results = new List<string>();
            foreach (Match m in mc)
            {
                string text = m.Value;
                if (!(transform_match is null))
                    text = transform_match(text);

                if (!(text is null))
                    if (text != "")
                        results.Add(text);
            }

            return results.ToArray();
        }

        public static string[] Matches(string input, string pattern)
        {
            // Simpoly returns matching expressions
            return Matches(input, pattern, null);
        }
    }

    internal class StringHelper
    {
        internal StringHelper()
        {
        }

        /// <summary>
        /// Replaces the file with the text plus a line break; errors go back to the caller.
        /// </summary>
        internal static void Save(string string_to_save, string fullfilepath)
        {
            try
            {
                System.IO.FileInfo fi = new System.IO.FileInfo(fullfilepath);
                StreamWriter w = fi.CreateText();
                w.WriteLine(string_to_save);
                w.Flush();
                w.Close();
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Two nulls are equal and one null is not. Each name is split at its last dot, and name
        /// and extension (without the dot) are compared case-insensitively, untrimmed, with
        /// wildcards. E.g. "Data.CSV" against "data*": "CSV" matches the extension "*", "DATA"
        /// matches "DATA*", so the result is true.
        /// </summary>
        internal static bool CompareFilename(string filename, string compareTo)
        {
            if (filename == null && compareTo == null)
            {
                return true;
            }
            if (compareTo == null || filename == null)
            {
                return false;
            }

            string name1 = "";
            string ext1 = "";
            int pos = filename.LastIndexOf(".");
            if (pos >= 0)
            {
                ext1 = filename.Substring(pos);
                name1 = filename.Substring(0, pos);  // first part of string
            }
            else
            {
                name1 = filename;
            }
            ext1 = ext1.TrimStart(".".ToCharArray());

            string name2 = compareTo;
            string ext2 = "";
            pos = compareTo.LastIndexOf(".");
            if (pos >= 0)
            {
                ext2 = compareTo.Substring(pos);
                name2 = compareTo.Substring(0, pos);
            }
            else
            {
                name2 = compareTo;
            }
            ext2 = ext2.TrimStart(".".ToCharArray());

            // A pattern such as "report*" has no extension, so its extension becomes "*" and the
            // trailing wildcard covers any extension.
            if (!(ext2.Length > 0))
            {
                if (name2.EndsWith("*"))
                {
                    ext2 = "*";
                }
            }
            if (Compare(ext1, ext2, false, false, true))  // do not trim ... and support wildcards
            {
                if (Compare(name1, name2, false, false, true))  // do not trim ... and support wildcards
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
        /// <summary>
        /// Null equals only null. Trimming and upper-casing happen before matching. Wildcards apply
        /// only when exactly one side contains '*', and that side becomes the pattern in in1.
        /// </summary>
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
            // Every path through the body reaches a break, so it runs at most once and only picks
            // the mode and operand order.
            while (use_wildcards)
            {
                int pos1 = in1.IndexOf("*");
                int pos2 = in2.IndexOf("*");
                if (pos1 < 0 && pos2 < 0)
                {
                    use_wildcards = false;
                    break;
                }
                // With '*' on both sides the strings are compared literally.
                if (pos1 >= 0 && pos2 >= 0) // both sides... no go.
                {
                    use_wildcards = false;
                    break;
                }
                if (pos2 >= 0)  // wildcard on in2, swap in1-in2
                {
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
                else
                {
                    return false;
                }
            }
            if (in1 == "*")
            {
                return true;  // match anything. Good match, or destroyer of life.
            }
            // Pieces between asterisks must appear in order. Unless the pattern starts or ends
            // with '*', its first piece must begin the text and its last piece must end it. E.g.
            // "A*C*E" against "ABCDE" finds A at 0, C at 2 and E at 4, so the result is true.
            string[] cols = in1.Split("*".ToCharArray());
            if (!in1.StartsWith("*"))
            {
                if (!in2.StartsWith(cols[0]))
                {
                    return false;
                }
            }
            if (!in1.EndsWith("*"))
            {
                if (!in2.EndsWith(cols[cols.Length - 1]))
                {
                    return false;
                }
            }
            int pos3 = 0;
            foreach (string col in cols)
            {
                if (col != null)
                {
                    if (col.Length > 0)
                    {
                        // Each search starts where the previous piece ended, so pieces cannot
                        // overlap: "AB*B" against "AB" passes the prefix and suffix checks but
                        // fails here.
                        int pos4 = in2.IndexOf(col, pos3);
                        if (pos4 < 0)
                        {
                            return false;
                        }
                        pos3 = pos4 + col.Length;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Unlike Save, writes the text without a trailing line break.
        /// </summary>
        internal static void SaveToFile(string string_to_save, string textfile_fullpath)
        {
            FileInfo fi = new FileInfo(textfile_fullpath);
            StreamWriter w = fi.CreateText();
            w.Write(string_to_save);
            w.Flush();
            w.Close();
            w = null;
            fi = null;
        }

        /// <summary>
        /// Returns the whole file as one string; a missing file throws to the caller.
        /// </summary>
        internal static string ReadFromFile(string textfile_fullpath)
        {
            string output = "";
            FileInfo fi = new FileInfo(textfile_fullpath);
            StreamReader r = fi.OpenText();
            output = r.ReadToEnd();
            r.Close();
            r = null;
            fi = null;
            return output;
        }

        /// <summary>
        /// Returns the next piece starting at index, either a run of characters not in delims or a
        /// single delimiter character, and moves index just past it. Returns null once the end is
        /// reached. E.g. "ab,,c" with delims "," yields "ab", ",", ",", "c", then null.
        /// </summary>
        internal static string NextToken(ref int index, ref string text, ref string delims)
        {
            int tkn_length = -1;

            for (int pos = index; pos < text.Length; pos++)
            {
                // Determine what state we are in.
                // If we're in a token, keep going until we hit
                // a delimiter - Return the token.
                // If we're in a delimiter (and not token), keep going
                // until we're at a non-delimiter (and set the token
                // start farther along)

                if (!delims.Contains(text[pos].ToString()))
                {
                    // Not a delimiter!
                    if (tkn_length == -1)
                    {
                        // Not in a token... this is the start!
                        index = pos;
                        tkn_length = 1;
                    }
                    else
                    {
                        // in a token, therefore we're now one character longer!
                        tkn_length++;
                    }
                }
                else
                {
                    // Is a delimiter... if we're in a token, we stop.
                    if (tkn_length >= 0)
                    {
                        // we're in a token, so we're now done!
                        int start = index;
                        // index was set to the token's first character, so adding its length lands
                        // on the delimiter that ended it, which the next call returns.
                        index += tkn_length;
                        return text.Substring(start, tkn_length);
                    }
                    else
                    {
                        // not in a token, therefore entering a delimiter!
                        index = pos + 1;  // Start on next character.
                        // A delimiter met outside a token is returned by itself, one character per
                        // call.
                        return text[pos].ToString();
                    }
                }
            }

            // Text ending inside a token returns that token and leaves index at text.Length.
            if (tkn_length >= 0)
            {
                // end of string, but we were in a token!  Return what's left in the string.
                int start = index;
                index += tkn_length;
                return text.Substring(start, tkn_length);
            }
            return null;
        }
    }
}
