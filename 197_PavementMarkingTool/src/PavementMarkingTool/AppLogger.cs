/*
 * Builds a log file path under the roaming AppData folder from an organization folder and a file
 * name, appends text lines to that file, and formats exception chains as text. The path parts are
 * joined with no separators added, so both parts are expected to start with a backslash. For
 * example, "\Org" and "\pmt.log" give AppData + "\Org\Logs\pmt.log". Only the two-argument
 * constructor checks its arguments and creates the folders.
 */
using System;
using System.IO;
using System.Text;

namespace PavementMarkingTool
{
    public class AppLogger
    {
        /// <summary>
        /// Includes its leading backslash, for example "\pmt.log".
        /// </summary>
        private string logfilename;

        private string organizationname;

        public string AppDataPath
        {
            get
            { return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData); }
        }

        /// <summary>
        /// Builds the same path that WriteLine appends to.
        /// </summary>
        public string PMTLogFileName
        { get { return SignsAppLogFileSpec + logfilename; } }

        public string SignsAppLogFileSpec
        { get { return this.AppDataPath + organizationname + "\\Logs"; } }

        /// <summary>
        /// Checks nothing and creates no folders, so the Logs folder must already exist before
        /// WriteLine is called.
        /// </summary>
        public AppLogger(string organizationname)
        {
            logfilename = "\\Peltelin.log";
            this.organizationname = organizationname;
        }

        public AppLogger(string logfilename, string organizationname)
        {
            if (String.IsNullOrEmpty(logfilename))
            {
                throw new ArgumentNullException("Parameter logFileName cannot be null or emtpy.", "logFileName");
            }

            // Only checks that a backslash appears somewhere; the path properties expect it at the
            // start.
            if (!logfilename.Contains(@"\"))
            {
                throw new ArgumentException(@"Parameter logFileName must have a folder separator slash \ ");
            }

            if (string.IsNullOrEmpty(organizationname))
            {
                throw new ArgumentNullException("Parameter organizationName cannot be null or emtpy.", "organizationName");
            }

            if (!organizationname.Contains(@"\"))
            {
                throw new ArgumentException(@"Parameter organizationName must have a folder separator slash \ ");
            }

            this.logfilename = logfilename;
            this.organizationname = organizationname;

            // Failures are printed to the console and reported only as a false return, which is
            // not checked here, so construction goes on regardless.
            CreateNewFolder(AppDataPath + organizationname);
            CreateNewFolder(SignsAppLogFileSpec);
        }

        /// <summary>
        /// Returns true if the folder already exists or was created. Every exception is printed to
        /// the console and returns false.
        /// </summary>
        public bool CreateNewFolder(string FolderSpec)
        {
            try
            {
                if (!Directory.Exists(FolderSpec))
                {
                    DirectoryInfo di = Directory.CreateDirectory(FolderSpec);
                }

                return true;
            }
            catch (UnauthorizedAccessException UAEx)
            {
                Console.WriteLine(UAEx.Message);
            }
            catch (ArgumentNullException ANEx)
            {
                Console.WriteLine(ANEx.Message);
            }
            catch (ArgumentException AEx)
            {
                Console.WriteLine(AEx.Message);
            }
            catch (PathTooLongException PLEx)
            {
                Console.WriteLine(PLEx.Message);
            }
            catch (DirectoryNotFoundException DNFEx)
            {
                Console.WriteLine(DNFEx.Message);
            }
            catch (IOException IOEx)
            {
                Console.WriteLine(IOEx.Message);
            }
            catch (NotSupportedException NSEx)
            {
                Console.WriteLine(NSEx.Message);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }

            return false;
        }

        public void WriteLine(string s)
        {
            // Opens, appends and closes the file on each call; AppendText creates the file if it
            // is missing.
            using (StreamWriter w = File.AppendText(SignsAppLogFileSpec + logfilename))
            {
                w.WriteLine(s);
            }
        }


        /// <summary>
        /// Walks the InnerException chain from the outermost exception inward. An exception with
        /// one inner gives a "Base Exception:" block and then an "Inner Exception # 1 |" block,
        /// each with its stack trace when there is one.
        /// </summary>
        public string BuildExceptionMessage(Exception ex)
        {
            var sb = new StringBuilder();
            var count = 0;

            while (ex != null)
            {
                sb.AppendLine((count > 0 ? "\nInner Exception # " + count + " | " : "\nBase Exception: ") + ex.Message + "\n");

                if (!String.IsNullOrEmpty(ex.StackTrace))
                {
                    sb.AppendLine("Stack Trace: " + ex.StackTrace + "\n");
                }
                ex = ex.InnerException;
                count++;
            }

            return sb.ToString();
        }
    }
}
