/*
 * Routes the program's messages to a platform logger at trace, error or debug level. Separately,
 * it appends lines to a plain text file under the user's roaming application data folder.
 * Initialize must run first for that file: it stores the organization sub-folder and file name,
 * creates the folders and enables WriteLine, which does nothing before that. The remaining
 * properties read platform configuration variables to locate the logging configuration file and,
 * from its XML, the rolling file appender's output path with ${VAR} references expanded.
 * Exceptions become one multi-line message covering the whole inner-exception chain.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.Text.RegularExpressions;
using System.Windows;
using Bentley.DgnPlatformNET;
using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Common
{
    internal class LogUtility
    {
        private static bool m_isInitialized;
        private static string m_logFileName;
        private static string m_organizationName;
        /// <summary>
        /// One static logger serves Log, LogTrace, LogError and LogDebug, and these calls do not
        /// depend on Initialize.
        /// </summary>
        static ILogger s_logger = LoggerManager.CreateLogger("PELTELIN");


        /// <summary>
        /// Opens the log file in notepad for viewing
        /// </summary>
        public static void OpenLogFile()
        {
            var logFile = SignsAppLogFileSpec + m_logFileName;
            // First collapses doubled backslashes, then doubles every backslash, e.g. C:\\a\b
            // becomes C:\a\b and then C:\\a\\b. That doubled form is what the existence check and
            // Notepad receive.
            logFile = logFile.Replace("\\\\", "\\");
            //next line is for xml or regex string to escape the CreateLogger slashes
            logFile = logFile.Replace("\\", "\\\\");
            // The path is also written to the text log, which only happens after Initialize.
            WriteLine(">>OpenLogFile: " + logFile);
            // A missing file shows a message box with a stop icon, and nothing is launched.
            if (!File.Exists(logFile))
            {
                System.Windows.MessageBox.Show($"Logger log file {logFile} does not exist.", "Error", MessageBoxButton.OK,
                    MessageBoxImage.Stop);

                return;
            }

            System.Diagnostics.Process.Start("notepad.exe", logFile);
        }
        /// <summary>
        /// Gets the Local AppData +Org + Logs path and file
        /// </summary>
        public static string LogFile => SignsAppLogFileSpec + m_logFileName;

        public static string AppDataPath => Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);

        /// <summary>
        /// The parts are joined by plain concatenation, so the organization name needs a leading
        /// backslash to form a sub-folder, e.g. \Org gives AppData\Org\Logs. Initialize only checks
        /// that a backslash appears somewhere in it.
        /// </summary>
        public static string SignsAppLogFileSpec => AppDataPath + m_organizationName + @"\Logs";


        /// <summary>
        /// The path of the platform logging configuration file, taken from the
        /// MS_BSILOG_CONFIG_FILE configuration variable.
        /// </summary>
        public static string BentleyLoggerConfigFile => ConfigurationManager.GetVariable("MS_BSILOG_CONFIG_FILE");
        /// <summary>
        /// Gets the log file defined in log properties file
        /// </summary>
        /// <remarks>Log4 dlls are build from C++ calls and need slash report write to file unlike C# calls with cut and pasteable file path</remarks>
        public static string BentleyLoggerLogFile
        {
            get
            {
                string result = null;
                try
                {
                    // A missing config file, a parse error or any other exception gives an empty
                    // string, never null.
                    var configInfo = new FileInfo(BentleyLoggerConfigFile);
                    if (!configInfo.Exists)
                        return string.Empty;
                    var fileStream = configInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
                    if (fileStream == null)
                        return string.Empty;
                    var configXmlDocument = new XmlDocument();
                    var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore };
                    var reader = XmlReader.Create(fileStream, settings);
                    configXmlDocument.Load(reader);


                    if (configXmlDocument == null)
                        return string.Empty;
                    // Takes the first appender whose class attribute is the log4j
                    // RollingFileAppender and that has exactly one param named File; all other
                    // appenders are skipped.
                    var appenders = configXmlDocument.GetElementsByTagName("appender");
                    for (var i = 0; i < appenders.Count; ++i)
                    {
                        if (!(appenders[i] is XmlElement xmlElement)) continue;
                        var xmlAttributeCollection = xmlElement.Attributes;
                        var attribute = xmlAttributeCollection["class"];
                        if (attribute == null)
                            continue;

                        if (attribute.InnerText != "org.apache.log4j.RollingFileAppender")
                            continue;
                        var topLevelNodes = xmlElement.SelectNodes("param[@name='File']");
                        if (topLevelNodes.Count != 1)
                            continue;
                        var paramNode = topLevelNodes[0];
                        // A File param without a value attribute throws here, and the catch turns
                        // that into an empty string.
                        result = paramNode.Attributes["value"].Value;
                        break;
                    }
                }
                catch (Exception)
                {
                    return string.Empty;
                }
                if (result == null)
                    return string.Empty;
                // ${NAME} references in the path are expanded from environment variables before
                // the path is returned.
                return ExpandString(result);
            }
        }

        /// <summary>
        /// Expands the string for enviroment variables.
        /// </summary>
        /// <param name="input">The input.</param>
        /// <returns></returns>
        /// <remarks>each match needs to be surrounded by brackets to product that match;
        /// for instance:  (\\${([^}]*)})</remarks>
        private static string ExpandString(string input)
        {
            // Group 1 captures the text between ${ and }, e.g. ${TEMP} yields TEMP. A variable
            // that is not set leaves the match as written, so ${NOPE}\x.log comes back unchanged.
            var regex = new Regex(@"\$\{([^\}]*)\}");
            var result = regex.Replace(input, match =>
            {
                var env = match.Groups[1].Value;
                var env2 = Environment.GetEnvironmentVariable(env);
                return env2 ?? match.Value;
            });

            return result;
        }

        /// <summary>
        /// Is this on or off in properties file?
        /// </summary>
        public static bool BentleyLoggerLogFileExists => File.Exists(BentleyLoggerConfigFile);

        /// <summary>
        /// Is this on or off in properties file?
        /// </summary>
        public static bool BentleyLoggerLogEnabled =>
            ConfigurationManager.GetVariable("MS_BSILOG_ENABLE") == "1";



        /// <summary>
        /// 20230419: logfilename should have a sub-folder in it - \ + "SignsAppLogger.txt"; 
        /// organizationName should be a sub-folder \ + organizationName
        /// </summary>
        /// <param name="logFileName"></param>
        /// <param name="organizationName"></param>
        public static void Initialize(string logFileName, string organizationName)
        {
            // Both arguments must be non-empty and contain a backslash, because they are appended
            // directly to paths. A violation throws before any field is changed.
            if (string.IsNullOrEmpty(logFileName)) throw new ArgumentNullException(nameof(logFileName), "Parameter logFileName cannot be null or emtpy.");
            if (!logFileName.Contains(@"\")) throw new ArgumentException(@"Parameter logFileName must have a folder separator slash \ ");

            if (string.IsNullOrEmpty(organizationName)) throw new ArgumentNullException(nameof(organizationName), "Parameter organizationName cannot be null or emtpy.");
            if (!organizationName.Contains(@"\")) throw new ArgumentException(@"Parameter organizationName must have a folder separator slash \ ");
            // A repeated call replaces both names, and later writes go to the new path.
            m_logFileName = logFileName;
            m_organizationName = organizationName;
            // The organization folder is created before its Logs sub-folder. CreateNewFolder
            // swallows failures, so m_isInitialized is set even when a folder could not be made.
            CreateNewFolder(AppDataPath + m_organizationName);
            CreateNewFolder(SignsAppLogFileSpec);
            m_isInitialized = true;
        }

        public static bool CreateNewFolder(string FolderSpec)
        {
            try
            {
                // Returns true when the folder already exists or was created, and false after any
                // exception, whose message goes to the console.
                if (!Directory.Exists(FolderSpec))
                    Directory.CreateDirectory(FolderSpec);

                return true;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }

            return false;
        }

        /// <summary>
        /// Appends a line to the log file once the log is initialized.
        /// </summary>
        /// <param name="s"></param>
        public static void WriteLine(string s)
        {
            // Silently does nothing until Initialize has run.
            if (!m_isInitialized) return;
            // The file is opened, appended and closed for every line, so each line is written out
            // when the method returns.
            using (var sw = File.AppendText(SignsAppLogFileSpec + m_logFileName))
            {
                sw.WriteLine($"{s}");
            }
        }

        public static void LogEx(Exception ex)
        {
            LogError(BuildExceptionMessage(ex));
        }

        public static void Log(string message)
        {
            // Log writes at trace level, exactly like LogTrace.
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

        private static string BuildExceptionMessage(Exception ex)
        {
            var sb = new StringBuilder();
            var innerCount = 0;
            // Walks the InnerException chain and numbers each level. For example, an exception
            // with one inner exception gives a Base Exception block followed by an Inner Exception
            // # 1 block, each with its stack trace when one exists.
            while (ex != null)
            {
                sb.AppendLine((innerCount > 0 ? "\nInner Exception # " + innerCount + " | " : "\nBase Exception: ") + ex.Message + "\n");

                if (!string.IsNullOrEmpty(ex.StackTrace))
                {
                    sb.AppendLine("Stack Trace: " + ex.StackTrace + "\n");
                }

                ex = ex.InnerException;
                innerCount++;
            }

            return sb.ToString();
        }

    }


}
