/*
 * Appends text lines to a log file under the user's roaming application-data folder and formats
 * exception chains for it. The constructor validates both path pieces and creates the organization
 * folder and its Logs subfolder. WriteLine then opens, appends to and closes the file on every
 * call, so no handle is held between writes. Paths are built by plain string concatenation, so
 * each piece must bring its own backslash.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;

namespace DalvoLor
{
    public class AppLogger
    {
        private String m_logFileName;
        private String m_organizationName;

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
                // Example: with organization name "\Org" this yields the roaming folder followed
                // by "\Org\Logs". No separator is inserted, which is why the constructor checks
                // for backslashes.
                return AppDataPath + m_organizationName + "\\Logs";
            }
        }

        public AppLogger(String logFileName, String organizationName)
        {
            if (String.IsNullOrEmpty(logFileName))
                throw new ArgumentNullException("Parameter logFileName cannot be null or emtpy.", "logFileName");

            if (!logFileName.Contains(@"\"))
                throw new ArgumentException(@"Parameter logFileName must have a folder separator slash \ ");

            if (String.IsNullOrEmpty(organizationName))
                throw new ArgumentNullException("Parameter organizationName cannot be null or emtpy.", "organizationName");

            if (!organizationName.Contains(@"\"))
                throw new ArgumentException(@"Parameter organizationName must have a folder separator slash \ ");

            m_logFileName = logFileName;
            m_organizationName = organizationName;

            // Parent folder first, then its Logs subfolder; CreateNewFolder returns false instead
            // of throwing when a folder can't be made.
            CreateNewFolder(AppDataPath + m_organizationName);
            CreateNewFolder(SignsAppLogFileSpec);
        }

        /// <summary>
        /// Returns true when the folder already exists or was created; any exception is written to
        /// the console and turns into false.
        /// </summary>
        public bool CreateNewFolder(String FolderSpec)
        {
            try
            {
                if (!Directory.Exists(FolderSpec))
                    Directory.CreateDirectory(FolderSpec);

                return true;
            }
            catch (UnauthorizedAccessException ua)
            {
                Console.WriteLine(ua.Message);
            }
            catch (ArgumentNullException arguNullEx)
            {
                Console.WriteLine(arguNullEx.Message);
            }
            catch (ArgumentException argEx)
            {
                Console.WriteLine(argEx.Message);
            }
            catch (PathTooLongException pathLongEx)
            {
                Console.WriteLine(pathLongEx.Message);
            }
            catch (DirectoryNotFoundException dirEx)
            {
                Console.WriteLine(dirEx.Message);
            }
            catch (IOException ioEx)
            {
                Console.WriteLine(ioEx.Message);
            }
            catch (NotSupportedException notSupEx)
            {
                Console.WriteLine(notSupEx.Message);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }

            return false;
        }

        public void WriteLine(String s)
        {
            // File.AppendText creates the file if it is missing; the writer is disposed after the
            // single line, which flushes it.
            using (StreamWriter w = File.AppendText(SignsAppLogFileSpec + m_logFileName))
            {
                w.WriteLine(s);
            }
        }

        /// <summary>
        /// Walks the InnerException chain from the outermost exception inward. For example, an
        /// exception wrapping one inner exception gives a "Base Exception" block followed by "Inner
        /// Exception # 1", each with its stack trace when one is present.
        /// </summary>
        public String BuildExceptionMessage(Exception ex)
        {
            var sb = new StringBuilder();

            var index = 0;

            while (ex != null)
            {
                sb.AppendLine((index > 0 ? "\nInner Exception # " + index.ToString() + " | " : "\nBase Exception: ") + ex.Message + "\n");
                if (!String.IsNullOrEmpty(ex.StackTrace))
                {
                    sb.AppendLine("Stack Trace: " + ex.StackTrace + "\n");
                }
                ex = ex.InnerException;
                index++;
            }

            return sb.ToString();
        }


    }



}
