/*
 * Writes a string and a line terminator to a file, creating it or replacing its content.
 */
using System.Windows.Forms;
using System.IO;
using Bentley.Interop.MicroStationDGN;
using Microsoft.Office.Interop.Excel;

namespace BRIVABEX.Helpers
{
    public class DebugHelper
    {
        public DebugHelper()
        {
        }


        public static void SaveToFile(string stringToSave, string filename)
        {
            // Any exception, such as from a bad path or denied access, is swallowed, so callers
            // get no sign of failure.
            try
            {
                FileInfo fileInfo = new FileInfo(filename);
                StreamWriter writer = fileInfo.CreateText();

                writer.WriteLine(stringToSave);
                writer.Flush();
                writer.Close();
            }
            catch
            {
            }
        }


    }
}
