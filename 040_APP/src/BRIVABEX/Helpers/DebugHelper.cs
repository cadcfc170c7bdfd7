using System.IO;
using System.Windows.Forms;

namespace BRIVABEX.Helpers
	{
	internal class DebugHelper
		{
		internal DebugHelper()
			{
			}
		internal static void SaveToFile(string stringToSave,  string filename)
			{
			try
				{
				FileInfo fileinfo=new FileInfo(filename);
				StreamWriter stream=fileinfo.CreateText();
				stream.WriteLine(stringToSave);
				stream.Flush();
				stream.Close();
				}
			catch
				{
				}
			}
		internal static void AppendToFile(string stringToAppend,  string filename)
			{
			try
				{
				FileInfo fileinfo=new FileInfo(filename);
				StreamWriter stream=fileinfo.AppendText();
				stream.WriteLine(stringToAppend);
				stream.Flush();
				stream.Close();
				}
			catch
				{
				}
			}


		}
	}
