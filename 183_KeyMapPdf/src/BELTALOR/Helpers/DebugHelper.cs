/*
 * Writes a string, followed by a line terminator, to a file, creating or overwriting it; any
 * exception while creating or writing is swallowed, so a failure gives the caller no signal.
 */
using Bentley.Interop.MicroStationDGN;

namespace BELTALOR.Helpers{
    class DebugHelper
    {
        public DebugHelper()
        {
        }

        internal static void SaveToFile(string stringToSave, string filename)
        {
            try
            {
                System.IO.FileInfo objFile = new System.IO.FileInfo(filename);
                System.IO.StreamWriter objStreamReader;

                objStreamReader = objFile.CreateText();
                objStreamReader.WriteLine( stringToSave );
                objStreamReader.Flush();
                objStreamReader.Close();
            }
            catch
            {
            }
        }
    }
}
