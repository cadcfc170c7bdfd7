/*
 * Writes diagnostics in two ways. WriteLine appends lines to a per-user file under the roaming
 * application data folder, while the Log methods forward to a platform logger that is created once
 * for the class. Initialize must run first to set the static file name and the organization
 * folder. The path properties build on each other: AppDataPath, then the organization, then \Logs,
 * then the file name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows;
using System.Xml;

namespace Common
{
    internal class LogUtility
    {
        /// <summary>
        /// Both are set only by Initialize and are joined without separators, so for example \Org
        /// and \app.log give &lt;AppData&gt;\Org\Logs\app.log.
        /// </summary>
        private static string m_logFileName;
        private static string m_organizationName;

        /// <summary>
        /// Opens the log file in Notepad, or shows an error box if the file is absent. Notepad is
        /// started without waiting for it to close.
        /// </summary>
        public static void OpenLogFile()
        {
            // Worked case: C:\Org\Logs\\a.log first becomes C:\Org\Logs\a.log and then
            // C:\\Org\\Logs\\a.log.
            string logFileSpec = SignsAppLogFileSpec + m_logFileName;
            // Replace "\\" (or any other occurence of exactly two slashes with one slash \ )
            logFileSpec = logFileSpec.Replace("\\\\", "\\");
            // Replace "\" with "\\"
            logFileSpec = logFileSpec.Replace("\\", "\\\\");
            // This line is written before the existence check, and once initialized, WriteLine
            // creates the file if it is missing.
            WriteLine(">>OpenLogFile: " + logFileSpec);
            if (!File.Exists(logFileSpec))
            {
                MessageBox.Show(String.Format("Logger log file {0} does not exist.", logFileSpec), "Error",
                        MessageBoxButton.OK, MessageBoxImage.Hand);
                return;
            }
            System.Diagnostics.Process.Start("notepad.exe", logFileSpec);
        }
        public static string LogFile
        {
            get
            {
                return SignsAppLogFileSpec + m_logFileName;
            }
        }
        public static string AppDataPath
        {
            get
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            }
        }
        public static string SignsAppLogFileSpec
        {
            get
            {
                // AppDataPath has no trailing separator, which is why Initialize requires a
                // backslash in organizationName.
                return AppDataPath + m_organizationName + @"\Logs";
            }
        }
        public static string BentleyLoggerConfigFile
        {
            get
            {
                // Value of the MS_BSILOG_CONFIG_FILE configuration variable, which the members
                // below treat as the path of an XML logger config.
                return Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("MS_BSILOG_CONFIG_FILE");
            }
        }
        /// <summary>
        /// Returns the value of the File param in the first org.apache.log4j.RollingFileAppender
        /// appender that has exactly one such param, with ${NAME} references expanded. It returns
        /// empty when the config file is missing, when no appender matches, or when any step
        /// throws, such as a File param that has no value attribute.
        /// </summary>
        public static string BentleyLoggerLogFile
        {
            get
            {
                string logPath = null;
                try
                {
                    FileInfo fileInfo = new FileInfo(LogUtility.BentleyLoggerConfigFile);
                    if (!fileInfo.Exists)
                        return string.Empty;
                    FileStream fileStream = fileInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
                    if (fileStream == null)
                        return string.Empty;
                    XmlDocument xDoc = new XmlDocument();
                    XmlReaderSettings settings = new XmlReaderSettings();
                    // A DOCTYPE in the config is skipped rather than processed.
                    settings.DtdProcessing = DtdProcessing.Ignore;
                    XmlReader reader = XmlReader.Create(fileStream, settings);
                    xDoc.Load(reader);
                    if (xDoc == null)
                        return string.Empty;
                    XmlNodeList appenders = xDoc.GetElementsByTagName("appender");
                    for (int i = 0; i < appenders.Count; i++)
                    {
                        XmlElement appenderElement = appenders[i] as XmlElement;
                        XmlAttribute appenderClassAttribute = appenderElement.Attributes["class"];
                        if (appenderClassAttribute == null || appenderClassAttribute.InnerText != "org.apache.log4j.RollingFileAppender")
                            continue;
                        XmlNodeList paramNodes = appenderElement.SelectNodes("param[@name='File']");
                        if (paramNodes.Count != 1)
                            continue;
                        logPath = paramNodes[0].Attributes["value"].Value;
                        break;
                    }
                }
                catch (Exception)
                {
                    return string.Empty;
                }
                if (logPath == null)
                    return string.Empty;
                return ExpandString(logPath);
            }
        }

        /// <summary>
        /// Replaces each ${NAME} with the environment variable NAME, and unknown names keep their
        /// original text. With TEMP set to C:\Tmp, ${TEMP}\log.txt gives C:\Tmp\log.txt, while
        /// ${NOPE}\log.txt stays unchanged.
        /// </summary>
        private static string ExpandString(string input)
        {
            Regex r = new Regex(@"\$\{([^\}]*)\}");

            return r.Replace(input, match =>
            {
                return Environment.GetEnvironmentVariable(match.Groups[1].Value) ?? match.Value;
            });
        }
        public static bool BentleyLoggerLogFileExists
        {
            get
            {
                // Checks the file named by BentleyLoggerConfigFile, not the log file that is
                // parsed out of it.
                return File.Exists(BentleyLoggerConfigFile);
            }
        }
        public static bool BentleyLoggerLogEnabled
        {
            get
            {
                // True only when MS_BSILOG_ENABLE is exactly "1"; any other value gives false.
                return Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("MS_BSILOG_ENABLE") == "1";
            }
        }
        /// <summary>
        /// Gates WriteLine and is set at the end of Initialize.
        /// </summary>
        private static bool m_isInitialized = false;

        /// <summary>
        /// Both arguments must be non-empty and contain a backslash, otherwise an exception is
        /// thrown before any state changes. Calling Initialize again replaces the stored names.
        /// </summary>
        public static void Initialize(string logFileName, string organizationName)
        {
            if (string.IsNullOrEmpty(logFileName))
            {
                throw new ArgumentNullException(@"Parameter logFileName cannot be null or emtpy.", "logFileName");
            }

            if (!logFileName.Contains(@"\"))
            {
                throw new ArgumentException(@"Parameter logFileName must have a folder separator slash \ ");
            }

            if (string.IsNullOrEmpty(organizationName))
            {
                throw new ArgumentNullException(@"Parameter organizationName cannot be null or emtpy.", "organizationName");
            }

            if (!organizationName.Contains(@"\"))
            {
                throw new ArgumentException(@"Parameter organizationName must have a folder separator slash \ ");
            }

            m_logFileName = logFileName;
            m_organizationName = organizationName;
            CreateNewFolder(AppDataPath + m_organizationName);
            CreateNewFolder(SignsAppLogFileSpec);
            m_isInitialized = true;
        }


        /// <summary>
        /// Returns true when the folder already exists or was created. Any exception is printed to
        /// the console and gives false instead of propagating.
        /// </summary>
        public static bool CreateNewFolder(string FolderSpec)
        {
            try
            {
                // Determine whether the directory exists.
                if (!Directory.Exists(FolderSpec))
                    Directory.CreateDirectory(FolderSpec);
                return true;
            }
            catch (UnauthorizedAccessException ex)
            {
                Console.WriteLine(ex.Message);
            }
            catch (ArgumentNullException ex)
            {
                Console.WriteLine(ex.Message);
            }
            catch (ArgumentException ex)
            {
                Console.WriteLine(ex.Message);
            }
            catch (PathTooLongException ex)
            {
                Console.WriteLine(ex.Message);
            }
            catch (DirectoryNotFoundException ex)
            {
                Console.WriteLine(ex.Message);
            }
            catch (IOException ex)
            {
                Console.WriteLine(ex.Message);
            }
            catch (NotSupportedException ex)
            {
                Console.WriteLine(ex.Message);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Before Initialize, lines are dropped without error. After that, each call opens the file
        /// in append mode, creating it if needed, and closes it again.
        /// </summary>
        public static void WriteLine(string s)
        {
            if (!m_isInitialized)
            {
                return;
            }
            using (StreamWriter sw = File.AppendText(SignsAppLogFileSpec + m_logFileName))
            {
                sw.WriteLine(s);
            }
        }

        public static void LogEx(Exception ex)
        {
            // Logs at error level the messages and stack traces of the exception and all of its
            // inner exceptions.
            LogError(BuildExceptionMessage(ex));
        }

        /// <summary>
        /// Log and LogTrace both write at trace level, and none of these logging methods depends on
        /// Initialize.
        /// </summary>
        public static void Log(string message)
        {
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

        /// <summary>
        /// Created during type initialization under the name PELTELIN and shared by every Log
        /// method.
        /// </summary>
        private static Bentley.Logging.ILogger s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("PELTELIN");

        /// <summary>
        /// Walks the InnerException chain from the outermost exception. For example, an exception
        /// with one inner exception gives a Base Exception section followed by an Inner Exception #
        /// 1 section.
        /// </summary>
        private static string BuildExceptionMessage(Exception ex)
        {
            StringBuilder strBuilder = new StringBuilder();
            Exception exception = ex;

            for (int count = 0; exception != null; count++)
            {
                strBuilder.AppendLine((count > 0 ? "\nInner Exception # " + count.ToString() + " | " :
                    "\nBase Exception: ") + exception.Message + "\n");

                if (!String.IsNullOrEmpty(exception.StackTrace))
                {
                    strBuilder.AppendLine("Stack Trace: " + exception.StackTrace + "\n");
                }

                exception = exception.InnerException;
            }
            return strBuilder.ToString();
        }



    }
}
