/*
 * Writes a string to a file.
 */
using System.IO;
using System.Windows.Forms;

namespace BRIVABEX.Helpers
{
	internal class DebugHelper
	{
		public DebugHelper()
		{
		}

		/// <summary>
		/// CreateText overwrites any existing file, and every error is swallowed, so a failed write
		/// goes unreported.
		/// </summary>
		internal static void SaveToFile(string stringToSave, string filename)
		{
			try
			{
				FileInfo myfilename = new FileInfo(filename);
				StreamWriter myFile = myfilename.CreateText();

				myFile.WriteLine(stringToSave);
				myFile.Flush();  // update the stream
				myFile.Close();  // close the stream
			}
			catch
			{
			}
		}
	}
}
