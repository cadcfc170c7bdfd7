using System;
using System.IO;

/// <summary>
/// File system related helper method.
/// </summary>
/// <remarks>None</remarks>
/// Revision history:
///  2009/04/17 - Initial
namespace BELTALOR.Helpers
{
    internal class FileSystemHelper
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        /// <remarks>None</remarks>
        internal FileSystemHelper()
        {
        }

        /// <summary>
        /// Appends provided suffix to the end of the basename part of a full path.
        /// </summary>
        /// <param name="fullpath">Path to modify</param>
        /// <param name="filename_suffix">Suffix to append</param>
        /// <returns>String containing the provided path with the suffix appended at the end of its basename.</returns>
        /// <remarks>None</remarks>
        internal static string AppendSuffixToFileName(string fullpath, string filename_suffix)
        {
            string temp = "";
            int x1 = fullpath.LastIndexOf(".");
            // Both separator kinds are treated alike so that a dot inside a folder name is not
            // taken as an extension.
            int x2 = fullpath.Replace("/", "\\").LastIndexOf("\\");
            // The dot counts as an extension only when it follows the last separator; "a.b\\c"
            // gets the suffix at the end.
            if (x1 > x2)
            {
                // Extension is at the end.
                temp = fullpath.Substring(0, x1);
                temp += filename_suffix;
                // For "C:\\d\\f.txt" with suffix "_1" this gives "C:\\d\\f_1.txt".
                temp += fullpath.Substring(x1);
            }
            else
            {
                temp = fullpath + filename_suffix;
            }
            return temp;
        }

        /// <summary>
        /// Replaces the provided filename's extension.
        /// </summary>
        /// <param name="filename">Name of file to replace the extension on.</param>
        /// <param name="new_extension">Extension to replace with.</param>
        /// <returns>String containing the provided filename with a new extension.</returns>
        /// <remarks>if there are no previous extensions the new extension is appended to the end of the filename.</remarks>
        internal static string ReplaceExtension(string filename, string new_extension)
        {
            string temp = filename.Replace("/", "\\");

            int x1 = temp.LastIndexOf(".");
            int x2 = temp.LastIndexOf("\\");
            
            // check to make sure the file is not file/path params

            if (x1 <= x2)
            {
                 // The original filename is used here, so its slashes are kept as given.
                 return filename + new_extension;
           }

            //replace it.
            temp = filename.Substring(0, x1);
            // new_extension must carry its own dot, since the old dot is removed: "f.txt" with
            // ".bak" gives "f.bak".
            temp += new_extension;
                
           return temp;
        }
    }
}
