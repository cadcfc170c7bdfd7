/*
 * Provides static path helpers that treat the last '.' as the start of an extension only when it
 * comes after the last slash, with '/' and '\' handled alike, so dots in folder names are ignored.
 */
using System;
using System.Windows.Forms;

namespace BRIVABEX.Helpers
{
	class FileSystemHelper
	{
		#region Constructors / Destructors
		internal FileSystemHelper()
		{
		}
		#endregion

		#region Internal Methods

		/// <summary>
		/// For example, "C:\a\b.txt" with "_1" gives "C:\a\b_1.txt", and "C:\a.d\b" gives
		/// "C:\a.d\b_1".
		/// </summary>
		internal static string AppendSuffixToFileName(string fullpath, string filename_suffix)
		{
			string	new_filename = "";
			int forward_slash_last_pos = fullpath.LastIndexOf(".");
			int backward_slash_last_pos = fullpath.Replace("/","\\").LastIndexOf("\\");

			if (forward_slash_last_pos > backward_slash_last_pos)
			{
				new_filename = fullpath.Substring(0, forward_slash_last_pos);
				new_filename += filename_suffix;
				new_filename += fullpath.Substring(forward_slash_last_pos);
			}
			else
			{
				new_filename = fullpath + filename_suffix;
			}

			return new_filename;
		}

		/// <summary>
		/// new_extension must include its dot: "x.txt" with ".bak" gives "x.bak". The result is cut
		/// from the original string, not the slash-normalized copy.
		/// </summary>
		internal static string ReplaceExtension(string filename, string new_extension)
		{
			string	filename_work = filename.Replace("/", "\\");
			int forward_slash_last_pos = filename_work.LastIndexOf(".");
			int backward_slash_last_pos = filename_work.LastIndexOf("\\");

			if (forward_slash_last_pos > backward_slash_last_pos)
			{
				filename_work = filename.Substring(0, forward_slash_last_pos) + new_extension;
			}
			else
			{
				return (filename + new_extension);
			}

			return filename_work;
		}


		#endregion

	}
}
