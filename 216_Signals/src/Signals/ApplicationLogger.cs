/*
 * Appends text lines to a log file under the user's application data folder and formats exception
 * chains into text. The constructor checks both names, then creates the organization folder and
 * its Logs subfolder. WriteLine builds its file path from the same properties on each call.
 */
using System;
using System.IO;

namespace Signals
{
	public class ApplicationLogger
	{
		private string logfilename;
		private string organizationname;

		public string AppDataPath
		{
			get
			{
				return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
			}
		}

		public string SignsAppLogFileSpec
		{
			get
			{
				// Plain concatenation adds no separator: with organizationname "\\Org", the result
				// is the AppData path followed by "\\Org\\Logs".
				return AppDataPath + organizationname + "\\Logs";
			}
		}

		public ApplicationLogger(string logfilename, string organizationname)
		{
			if (string.IsNullOrEmpty(logfilename))
			{
				throw new ArgumentNullException("Parameter logFileName cannot be null or emtpy.", "logFileName");
			}

			// Both names are appended to paths without a separator, so each must carry its own
			// backslash.
			if (!logfilename.Contains("\\"))
			{
				throw new ArgumentException("Parameter logFileName must have a folder separator slash \\ ");
			}

			if (string.IsNullOrEmpty(organizationname))
			{
				throw new ArgumentNullException("Parameter organizationName cannot be null or emtpy.", "organizationName");
			}

			if (!organizationname.Contains("\\"))
			{
				throw new ArgumentException("Parameter organizationName must have a folder separator slash \\ ");
			}


			this.logfilename = logfilename;
			this.organizationname = organizationname;

			CreateNewFolder(AppDataPath + organizationname);

			CreateNewFolder(SignsAppLogFileSpec);
		}

		/// <summary>
		/// Returns true when the folder already exists or was created, and false on any exception,
		/// whose message goes to the console rather than to the log.
		/// </summary>
		public bool CreateNewFolder(string FolderSpec)
		{
			try
			{
				if (!Directory.Exists(FolderSpec))
				{
					Directory.CreateDirectory(FolderSpec);
				}

				return true;
			}
			catch (UnauthorizedAccessException e)
			{
				Console.WriteLine(e.Message);
			}
			catch (ArgumentNullException e)
			{
				Console.WriteLine(e.Message);
			}
			catch (ArgumentException e)
			{
				Console.WriteLine(e.Message);
			}
			catch (PathTooLongException p)
			{
				Console.WriteLine(p.Message);
			}
			catch (DirectoryNotFoundException p)
			{
				Console.WriteLine(p.Message);
			}
			catch (IOException p)
			{
				Console.WriteLine(p.Message);
			}
			catch (NotSupportedException p)
			{
				Console.WriteLine(p.Message);
			}
			catch (Exception p)
			{
				Console.WriteLine(p.Message);
			}
			return false;
		}

		public void WriteLine(string s)
		{ 
			// Opens, appends to and closes the file on each call; no separator is added, so a name
			// of "\\signals.log" ends up as ...\\Logs\\signals.log.
			using (StreamWriter sw = File.AppendText(SignsAppLogFileSpec + this.logfilename))
			{
				sw.WriteLine(s);
			}
		}

		/// <summary>
		/// Walks the InnerException chain from the outermost exception, numbering inner ones from
		/// 1; a null ex gives an empty string.
		/// </summary>
		public string BuildExceptionMessage(Exception ex)
		{
			System.Text.StringBuilder strMessage = new System.Text.StringBuilder();
			int exceptionLevel = 0;

			while (ex != null)
			{
				strMessage.AppendLine((exceptionLevel > 0 ? "\nInner Exception # " + exceptionLevel.ToString() + " | " : "\nBase Exception: ") + ex.Message + "\n");

				if (!string.IsNullOrEmpty(ex.StackTrace))
				{
					strMessage.AppendLine("Stack Trace: " + ex.StackTrace + "\n");
				}

				ex = ex.InnerException;
				exceptionLevel++;
			}

			return strMessage.ToString();
		}
	}
}
