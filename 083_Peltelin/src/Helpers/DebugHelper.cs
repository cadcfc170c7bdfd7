/*
 * Writes a string and a line terminator to a file, replacing any existing content and ignoring any
 * error.
 */
using System.IO;

namespace Peltelin.Helpers {
    public class DebugHelper {
        public DebugHelper() {
        }

        /// <summary>
        /// Saves 'stringToSave' to file 'filename'
        /// </summary>
        public static void SaveToFile(string stringToSave, string filename)
        {
            try
            {
                FileInfo f = new FileInfo(filename);
                // CreateText creates the file or overwrites an existing one, writing UTF-8.
                StreamWriter w = f.CreateText();
                w.WriteLine(stringToSave);
                w.Flush();
                w.Close();
            }
            catch
            {
            }
        }
    }
}
