/*
 * Edits file-path strings without touching the disk, either inserting a suffix before the
 * extension or swapping the extension. A period only counts as an extension when it comes after
 * the last slash or backslash.
 */
using System;

namespace BELTALOR.Helpers
{
    class FileSystemHelper
    {
        internal FileSystemHelper()
        {

        }
        internal static string AppendSuffixToFileName(string fullpath, string filename_suffix)
        {
            string ret = "";
            int idx_punct = fullpath.LastIndexOf(".");
            int idx_backslash = fullpath.Replace("/", "\\").LastIndexOf("\\");
            // E.g. C:\a.b\file has its last period at 4 and last backslash at 6, so it has no
            // extension and the suffix goes at the end.
            if (idx_punct > idx_backslash)
            {
                //has proper extension
                ret = fullpath.Substring(0, idx_punct);
                ret += filename_suffix;
                ret += fullpath.Substring(idx_punct);
            }
            else
            {
                //has no extension
                ret = fullpath + filename_suffix;
            }
            return ret;
        }
        internal static string ReplaceExtension(string filename, string new_extension)
        {
            string fn = filename.Replace("/", "\\");
            var idx = fn.LastIndexOf(".");
            var idx_backslash = fn.LastIndexOf("\\");

            // new_extension is joined as given, so a.txt with .xml gives a.xml, but with xml gives
            // axml.
            if (idx <= idx_backslash)
            {
                return filename + new_extension;
            }
            fn = filename.Substring(0, idx) + new_extension;
            return fn;
        }
    }
}
