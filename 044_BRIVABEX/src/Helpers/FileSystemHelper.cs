/*
 * String helpers that change the name part of a file path, treating '/' and '\' alike when finding
 * the last folder separator.
 */
using System;

namespace BRIVABEX.Helpers
{
   internal class FileSystemHelper
   {
      internal FileSystemHelper()
      {
      }

      /// <summary>
      /// A dot starts the extension only after the last separator: "C:\a\b.dgn" with "_x" gives
      /// "C:\a\b_x.dgn", while "C:\a.b\c" gives "C:\a.b\c_x".
      /// </summary>
      static internal String AppendSuffixToFileName(String fullpath, String filename_suffix)
      {
         String result = "";

         int i = fullpath.LastIndexOf(".");
         int n = fullpath.Replace("/", "\\").LastIndexOf("\\");

         if (i > n)
         {
            result = fullpath.Substring(0, i);
            result += filename_suffix;
            result += fullpath.Substring(i);
         }
         else
         {
            result = fullpath + filename_suffix;
         }

         return result;
      }
      
      /// <summary>
      /// new_extension must carry its dot: "f.dgn" with ".xml" gives "f.xml"; a name with no dot
      /// after the last separator gets it appended.
      /// </summary>
      static internal String ReplaceExtension(String filename, String new_extension)
      {
         String _filename = filename.Replace("/", "\\");
         int i = _filename.LastIndexOf(".");
         int n = _filename.LastIndexOf("\\");

         if (i <= n)
         {
            return filename + new_extension;
         }
         else
         {
            _filename = filename.Substring(0, i) + new_extension;
            return _filename;
         }
      }
   }
}
