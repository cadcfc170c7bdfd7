/*
 * Two path-string helpers that insert text before a file's extension or swap the extension,
 * treating both slash kinds as separators so that a dot in a folder name is not taken as the
 * extension.
 */
using System;
using Bentley.Interop.MicroStationDGN;


namespace BELTALOR.Helpers
{
    class FileSystemHelper
    {
        internal FileSystemHelper()
        {
        }

        internal static String AppendSuffixToFileName(String fullpath, String filename_suffix)
        {
            String result = "";
            int i = fullpath.LastIndexOf(".");
            int j = fullpath.Replace("/","\\").LastIndexOf("\\");
            // A dot counts as the extension only if it sits after the last separator; e.g.
            // "C:\a.b\file" with suffix "_x" gives "C:\a.b\file_x", while "C:\dir\map.dgn" gives
            // "C:\dir\map_x.dgn".
            if (i > j)
            {
                result = fullpath.Substring(0, i);
                result = result + filename_suffix;
                result = result + fullpath.Substring(i);
            }
            else
            {
                result = fullpath + filename_suffix;
            }
            return result;
        }

        internal static String ReplaceExtension(String filename, String new_extension)
        {
            String temp = filename.Replace("/", "\\");
            int i = temp.LastIndexOf(".");
            int j = temp.LastIndexOf("\\");
            // The old dot is cut off with the extension, so new_extension must carry its own:
            // "map.dgn" with ".pdf" gives "map.pdf".
            if (i > j)
            {
                return filename.Substring(0, i) + new_extension;
            }
            return filename + new_extension;
        }
    }
}
