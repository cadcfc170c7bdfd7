/*
 * Provides two logging channels. One is a plain text file under the user's roaming AppData folder,
 * written by WriteLine and opened in Notepad by OpenLogFile. The other is the Bentley logger
 * behind Log, LogTrace, LogError, LogDebug and LogEx. The text file path is built by joining
 * AppData, the organization folder, \Logs and the file name, and Initialize must set these before
 * WriteLine does anything. The remaining properties read the MicroStation configuration variables
 * that locate and enable the Bentley logger, and pull the rolling log file path out of its XML
 * config.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using ILog = Bentley.Logging.ILogger;
using LoggerManager = Bentley.ECSystem.Logging.LoggerManager;
using System.Windows;
using Bentley.DgnPlatformNET;
using System.Xml;
using System.Text.RegularExpressions;


namespace Common
{
    internal class LogUtility
    {
        /// <summary>
        /// Only Initialize sets this flag, and WriteLine does nothing while it is false.
        /// </summary>
        private static bool m_isInitialized = false;

        private static ILog s_logger = LoggerManager.CreateLogger("PELTELIN");
        /// <summary>
        /// Both names must contain a backslash, which Initialize checks, because the path
        /// properties join them by plain concatenation with no separators added.
        /// </summary>
        private static string m_logFileName;
        private static string m_organizationName;

        /// <summary>
        /// Shells out to Notepad.exe to display the log file.
        /// </summary>
        public static void OpenLogFile()
        {
            // First any doubled backslashes collapse to single ones, then every backslash is
            // doubled. So both a\b and a\\b end up as a\\b.
            string filespec = SignsAppLogFileSpec + m_logFileName;
            filespec = filespec.Replace(@"\\", @"\");
            filespec = filespec.Replace(@"\", @"\\");
            WriteLine(">>OpenLogFile: " + filespec);

            // If the file is missing, an error box is shown instead of starting Notepad.
            if (!File.Exists(filespec))
            {
                MessageBox.Show(string.Format("Logger log file {0} does not exist.", filespec), "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                return;
            }

            System.Diagnostics.Process.Start("notepad.exe", filespec);
        }
        public static string LogFile
        {
            // This is the same path that WriteLine appends to.
            get { return SignsAppLogFileSpec + m_logFileName; }   // Folder is created elsewhere.
        }
        public static string AppDataPath
        {
            get
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            }
        }
        /// <summary>
        /// Folder for the logs.
        /// </summary>
        public static string SignsAppLogFileSpec
        {
            get
            {
                // For example, with organizationName \Org the folder is <AppData>\Org\Logs. There
                // is no trailing separator, so logFileName has to supply it.
                return AppDataPath + m_organizationName + @"\Logs";
            }
        }
        public static string BentleyLoggerConfigFile
        {
            get
            {
                // Holds the path to the Bentley logger XML config, read from a MicroStation
                // configuration variable.
                return ConfigurationManager.GetVariable("MS_BSILOG_CONFIG_FILE");
            }
        }
        public static string BentleyLoggerLogFile
        {
            get
            {
                // Stays null unless a matching appender is found, and a null result becomes an
                // empty string at the end.
                string result = null;
                try
                {
                    FileInfo file = new FileInfo(BentleyLoggerConfigFile);
                    if (!file.Exists)
                        return string.Empty;

                    FileStream stream = file.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
                    if (stream == null)
                        return string.Empty;


                    XmlDocument doc = new XmlDocument();

                    XmlReaderSettings settings = new XmlReaderSettings();
                    settings.DtdProcessing = DtdProcessing.Ignore;      // Resolve CA3075

                    XmlReader reader = XmlReader.Create(stream, settings);

                    doc.Load(reader);
                    if (doc == null)
                        return string.Empty;

                    // Scans every appender element. It takes the File param of the first one whose
                    // class is the log4j RollingFileAppender and which has exactly one such param,
                    // and skips all others.
                    XmlNodeList nodeList = doc.GetElementsByTagName("appender");
                    for (int i = 0; i < nodeList.Count; i++)
                    {
                        if (((nodeList[i] as XmlElement).Attributes["class"]) == null)
                            continue;

                        if ((nodeList[i] as XmlElement).Attributes["class"].InnerText != "org.apache.log4j.RollingFileAppender")
                            continue;

                        XmlNodeList list = (nodeList[i] as XmlElement).SelectNodes("param[@name='File']");
                        if (list.Count == 1)
                        {
                            result = list[0].Attributes["value"].Value;
                            break;
                        }
                    }


                }
                catch (Exception)
                {
                    // Any read or parse failure, including a missing value attribute, gives an
                    // empty string instead of an exception.
                    return string.Empty;
                }

                if (result == null)
                    return string.Empty;

                // ${NAME} placeholders in the configured path are filled in from environment
                // variables.
                return ExpandString(result);
            }
        }
        private static string ExpandString(string input)
        {
            // Matches ${...} with any text except a closing brace inside, and group 1 is the
            // variable name. For example, ${TEMP}\bsi.log becomes the TEMP value followed by
            // \bsi.log, while an undefined ${NOPE} is left as written.
            Regex regex = new Regex(@"\$\{([^\}]*)\}");
            return regex.Replace(input, match =>
                   Environment.GetEnvironmentVariable(match.Groups[1].Value) ?? match.Value);
        }
        public static bool BentleyLoggerLogFileExists

        {
            get
            {
                // Checks for the config file named by MS_BSILOG_CONFIG_FILE, not for the log file
                // that the config points to.
                return File.Exists(BentleyLoggerConfigFile);
            }
        }
        public static bool BentleyLoggerLogEnabled
        {
            get
            {
                // True only when the variable is exactly "1"; any other value, such as "true",
                // gives false.
                return ConfigurationManager.GetVariable("MS_BSILOG_ENABLE") == "1" ? true : false;
            }
        }


        /// <summary>
        /// Call once at program startup.
        /// </summary>
        /// <param name="logFileName"> Folder separator slash is required.</param>
        /// <param name="organizationName"> Folder separator slash is required.</param>
        public static void Initialize(string logFileName, string organizationName)
        {
            // Both arguments must be non-empty and contain a backslash because they are joined
            // without separators. For example, organizationName \Org and logFileName \app.log give
            // <AppData>\Org\Logs\app.log.
            if (string.IsNullOrEmpty(logFileName))
                throw new ArgumentNullException("Parameter logFileName cannot be null or emtpy.", "logFileName");

            if (!logFileName.Contains(@"\"))
                throw new ArgumentException("Parameter logFileName must have a folder separator slash \\ ");

            if (string.IsNullOrEmpty(organizationName))
                throw new ArgumentNullException("Parameter organizationName cannot be null or emtpy.", "organizationName");

            if (!organizationName.Contains(@"\"))
                throw new ArgumentException("Parameter organizationName must have a folder separator slash \\ ");

            m_logFileName = logFileName;
            m_organizationName = organizationName;

            // Create Logs folder if it does not exist.
            CreateNewFolder(AppDataPath + m_organizationName);
            // The organization folder is created first, then its Logs subfolder.
            CreateNewFolder(SignsAppLogFileSpec);


            m_isInitialized = true;
        }



        /// <summary>
        /// Creates the folder if it does not exist.
        /// </summary>
        /// <param name="FolderSpec">Folder name spec to create</param>
        /// <returns>returns true upon success, false otherwise</returns>
        public static bool CreateNewFolder(string FolderSpec)
        {
            // Returns true when the folder already exists or has just been created. Every
            // exception is written to the console and turned into false, and nothing is rethrown.
            try
            {
                // Determine whether the directory exists.
                if (!Directory.Exists(FolderSpec))
                {
                    Directory.CreateDirectory(FolderSpec);
                }
                return true;
            }
            catch (UnauthorizedAccessException uae)
            {
                Console.WriteLine(uae.Message);
            }
            catch (ArgumentNullException ane)
            {
                Console.WriteLine(ane.Message);
            }
            catch (ArgumentException ae)
            {
                Console.WriteLine(ae.Message);
            }
            catch (PathTooLongException ptle)
            {
                Console.WriteLine(ptle.Message);
            }
            catch (DirectoryNotFoundException dnfe)
            {
                Console.WriteLine(dnfe.Message);
            }
            catch (IOException ioe)
            {
                Console.WriteLine(ioe.Message);
            }
            catch (NotSupportedException nse)
            {
                Console.WriteLine(nse.Message);
            }
            catch (Exception we)
            {
                Console.WriteLine(we.Message);
            }

            return false;
        }

        /// <summary>
        /// Appends the string to the log file.
        /// </summary>
        /// <param name="s"></param>
        public static void WriteLine(string s)
        {
            // Calls made before Initialize are dropped without any message.
            if (!m_isInitialized)
                return;

            // Each call opens the file, appends one line and closes it, so the file is not held
            // open between writes.
            using (StreamWriter w = File.AppendText(SignsAppLogFileSpec + m_logFileName))
            {
                w.WriteLine(s);
            }
        }
        public static void LogEx(System.Exception ex)
        {
            // The whole exception chain is written as a single error-level entry.
            LogError(BuildExceptionMessage(ex));
        }
        public static void Log(string message)
        {
            // Log writes at trace level, the same as LogTrace.
            s_logger.trace(message);
        }
        public static void LogTrace(string message)
        {
            s_logger.trace(message);
        }
        public static void LogError(string message)
        {
            s_logger.error(message);
        }
        public static void LogDebug(string message)
        {
            s_logger.debug(message);
        }
        private static string BuildExceptionMessage(System.Exception ex)
        {
            StringBuilder sb = new StringBuilder();
            // Counts how deep the loop is in the inner exception chain; 0 labels the outermost
            // exception.
            int nestLevel = 0;

            while (ex != null)
            {
                // For example, an exception with one inner exception gives a "Base Exception:"
                // block followed by an "Inner Exception # 1 |" block. Each block is followed by
                // its stack trace when one exists.
                sb.AppendLine(((nestLevel > 0 ? "\nInner Exception # " + nestLevel.ToString() + " | " : "\nBase Exception: "))
                            + ex.Message + "\n");

                if (!string.IsNullOrEmpty(ex.StackTrace))
                {
                    sb.AppendLine("Stack Trace: "
                            + ex.StackTrace + "\n");
                }

                ex = ex.InnerException;
                nestLevel++;
            }

            return sb.ToString();
        }
    }
}
