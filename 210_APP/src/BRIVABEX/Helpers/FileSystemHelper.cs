/*
 * Provides static helpers that split and rebuild file paths and search a semicolon-delimited list
 * of folders for a file.
 */
namespace BRIVABEX.Helpers
{
    using System;
    using System.IO;

    internal class FileSystemHelper
    {
        internal FileSystemHelper(){}

        internal static string AppendSuffixToFileName(string fullpath, string filename_suffix)
        {
            string newpath = "";
            
            int iDot = fullpath.LastIndexOf(".");
            int iSlash = fullpath.Replace("/","\\").LastIndexOf("\\");

            // A dot counts as an extension only when it comes after the last slash. For example,
            // "C:\a.b\file" with "_x" gives "C:\a.b\file_x", while "C:\d\file.dgn" gives
            // "C:\d\file_x.dgn".
            if (iDot > iSlash)
            {
                newpath = fullpath.Substring(0, iDot);
                newpath += filename_suffix;
                newpath += fullpath.Substring(iDot);
            }
            else
            {
                newpath = fullpath + filename_suffix;
            }

            return newpath;
        }

        internal static string ReplaceExtension(string filename, string new_extension)
        {
            string newfilename = filename.Replace("/", "\\") ;
            
            // Indexes are found on the normalised copy but used on the original, which works
            // because swapping "/" for "\" keeps the length. The new extension must include its
            // dot: "plan.dgn" with ".xml" gives "plan.xml".
            int iDot = newfilename.LastIndexOf(".");
            int iSlash = newfilename.LastIndexOf("\\");

            if (iDot <= iSlash)
                return filename + new_extension;

            newfilename = filename.Substring(0, iDot) + new_extension;

            return newfilename;
        }

        internal static FileInfo FindFile(string delimited_folderpaths, string filename)
        {
            string[] paths = delimited_folderpaths.Split(';');

            if (paths.Length <= 0)
                return null;

            // Searches folders in list order and returns the first match. Folders that are missing
            // or throw are skipped, and null comes back when nothing matches.
            foreach (string folderpath in paths)
            {
                try
                {
                    DirectoryInfo di = new DirectoryInfo(folderpath);

                    if (di.Exists == false)
                        continue;

                    FileInfo[] files = di.GetFiles(filename);

                    if (files.Length > 0 && files[0].Exists)
                        return files[0];
                }
                catch { }
            }

            return null;
        }
    }
}
