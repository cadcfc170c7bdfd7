using System;
using System.IO;
using System.Diagnostics;

/// <summary>
/// Debug related helper methods
/// </summary>
namespace BELTALOR.Helpers
{
    /// <summary>
    /// Class encapsulating basic debug helper methods
    /// </summary>
    /// <remarks></remarks>
    /// Revision history:
    ///  2009/04/17 - Initial
    internal class DebugHelper
    {
        /// <summary>
        /// Default constructor provided to satisfy CodeAnalysis
        /// </summary>
        /// <remarks>None</remarks>
        public DebugHelper()
        {

        }

        /// <summary>
        /// Save string data to a file.
        /// </summary>
        /// <param name="stringToSave">String you want saved</param>
        /// <param name="filename">Path to the file you want to append information to.</param>
        /// <remarks>If the file exists it will be overwritten. If the file does not exist it will be created.</remarks>
        internal static void SaveToFile(string stringToSave, string filename)
        {
            // Errors are swallowed, so a failed save is silent.
            try
            {
                FileInfo file = new FileInfo(filename);
                // CreateText truncates an existing file, and WriteLine adds a trailing line break
                // after the string.
                StreamWriter sw = file.CreateText();
                sw.WriteLine( stringToSave );
                sw.Flush();
                sw.Close();
            }
            catch
            {
                //Do nothing.
            }
        }

    }
}
