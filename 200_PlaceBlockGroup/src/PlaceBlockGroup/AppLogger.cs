using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Text;

namespace PlaceBlockGroup
{

    /// <summary>
    /// Appends text lines to a log file at AppData + organizationname + "\Logs" + logfilename. Both
    /// names are joined by plain concatenation, so each must begin with a backslash.
    /// </summary>
    public class AppLogger
    {

        /// <param name="organizationName">
        /// This is the name of the company or organization for which the folder will be created in the ApplicationData path
        /// </param>
        public AppLogger(string organizationname)
        {
          
            // This overload creates no folders, so the Logs folder must already exist before
            // WriteLine is called.
            logfilename = @"\Peltelin.log";

            this.organizationname = organizationname;
        }

        /// <param name="logFileName">
        /// the fullname of the Log file with the path prepended \\
        /// </param>
        /// <param name="organizationName">
        /// This is the name of the company or organization for which the folder will be created in the ApplicationData path
        /// </param>
        public AppLogger(string logfilename, string organizationname)
        {
            if (string.IsNullOrEmpty(logfilename))
            {
                throw new ArgumentNullException(@"Parameter logFileName cannot be null or emtpy.", "logFileName");
            }

            if (!logfilename.Contains(@"\"))
            {
                throw new ArgumentException(@"Parameter logFileName must have a folder separator slash \ ");
            }


            if (string.IsNullOrEmpty(organizationname))
            {
                throw new ArgumentNullException(@"Parameter organizationName cannot be null or emtpy.", "organizationName");
            }


            if (!organizationname.Contains(@"\"))
            {
                throw new ArgumentException(@"Parameter organizationName must have a folder separator slash \ ");
            }


            this.logfilename = logfilename;
            this.organizationname = organizationname;
            // The parent folder is created before the Logs folder. Failures are only written to
            // the console, so construction still succeeds.
            CreateNewFolder(AppDataPath + organizationname);

            CreateNewFolder(SignsAppLogFileSpec);
        }

        private string logfilename;
        private string organizationname;
        public string AppDataPath
        {
            get
            {
                return System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
            }
          
        }

        public string PBGLogFileName
        {
            get
            {
                return this.SignsAppLogFileSpec + this.logfilename;
            }
        }

        public string SignsAppLogFileSpec
        {
            get
            {
                
                return this.AppDataPath + this.organizationname + @"\Logs";
            }
           
        }

        /// <summary>
        /// Returns true if the folder already exists or was created, and false on any exception.
        /// Catch order matters: the derived types (PathTooLong, DirectoryNotFound, ArgumentNull)
        /// must come before their base types, or the code will not compile.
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
            catch (PathTooLongException PEx)
            {
                Console.WriteLine(PEx.Message);
            }
            catch (DirectoryNotFoundException DEx)
            {
                Console.WriteLine(DEx.Message);
            }
            catch (IOException IOEx)
            {
                Console.WriteLine(IOEx.Message);
            }
            catch (NotSupportedException NSEx)
            {
                Console.WriteLine(NSEx.Message);
            }
            catch (Exception eX)
            {
                Console.WriteLine(eX.Message);
            }

            return false;
        }

        /// <summary>
        /// Writes to The log file.
        /// </summary>
        /// <param name="s">The string to write into the log file.</param>
        public void WriteLine(string s)
        {

            // AppendText creates the file if it is missing but throws if the Logs folder is
            // missing.
            using (StreamWriter w = File.AppendText(this.SignsAppLogFileSpec + this.logfilename))
            {

                w.WriteLine(s);

            }

        }

        /// <summary>
        /// Walks the exception chain from outermost to innermost. For an exception with one inner
        /// exception the text is "Base Exception: outer", then "Inner Exception # 1 | inner". Each
        /// entry is followed by its stack trace when one exists.
        /// </summary>
        public string BuildExceptionMessage(Exception ex)
        {           
            var sb = new StringBuilder(); // do not seed randomly it must have the word Base Exception in the string as it is detected by utility function
            int counter = 0;
            while (ex != null)
            {
                sb.AppendLine((counter > 0 ? "\nInner Exception # " + counter.ToString() + " | " : "\nBase Exception: ") + ex.Message + "\n");
                if (!string.IsNullOrEmpty(ex.StackTrace))
                    sb.AppendLine("Stack Trace: " + ex.StackTrace + "\n");
                ex = ex.InnerException;
                counter++;
            }
            return sb.ToString();
        }
    }


}
