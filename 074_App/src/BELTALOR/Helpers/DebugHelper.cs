/*
 * Writes a string plus a line terminator to a file, creating or overwriting it, and silently
 * ignores any failure such as an invalid path.
 */
using System.IO;

namespace BELTALOR.Helpers
{
    class DebugHelper
    {
        public DebugHelper()
        {

        }
        internal static void SaveToFile(string stringToSave, string filename)
        {
            try
            {
                FileInfo f = new FileInfo(filename);
                var s = f.CreateText();

                s.WriteLine(stringToSave);
                s.Flush();
                s.Close();
            }
            catch
            {

            }
        }
    }
}
