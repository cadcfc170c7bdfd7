/*
 * Static path-string helpers that insert a suffix before a file's extension or swap that
 * extension, counting both slash kinds as folder separators.
 */
using System;

using BRIVABEX.SheetInfo;

namespace BRIVABEX.Helpers
{
    class FileSystemHelper
    {
        public FileSystemHelper()
        {
        }

        #region FILE_SYSTEM_UTILITIES

        internal static string AppendSuffixToFileName(string fullpath, string filename_suffix)
        {
            string new_fullpath = "";

            int period_pos = fullpath.LastIndexOf(".");
            // Slashes become backslashes only to find the last separator of either kind; the
            // length is unchanged, so the index still fits the original string.
            int backslash_pos = fullpath.Replace("/", "\\").LastIndexOf("\\");

            // Only a period after the last separator marks an extension: "a/b.dgn" with "_x" gives
            // "a/b_x.dgn", but "v.2\plan" gives "v.2\plan_x".
            if (period_pos > backslash_pos)
            {
                new_fullpath = fullpath.Substring(0, period_pos);
                new_fullpath += filename_suffix;
                new_fullpath += fullpath.Substring(period_pos);
            }
            else
            {
                new_fullpath = fullpath + filename_suffix;
            }

            return new_fullpath;
        }

        internal static string ReplaceExtension(string filename, string new_extension)
        {
            string normalized_filename = filename.Replace("/", "\\");
            int period_pos = normalized_filename.LastIndexOf(".");
            int backslash_pos = normalized_filename.LastIndexOf("\\");

            // The new extension replaces the text from the period on, so it must include its own
            // period: "plan.dgn" with ".xml" gives "plan.xml".
            if (period_pos <= backslash_pos)
            {
                return filename + new_extension;
            }

            normalized_filename = filename.Substring(0, period_pos) + new_extension;
            return normalized_filename;
        }

        #endregion
    }
}
