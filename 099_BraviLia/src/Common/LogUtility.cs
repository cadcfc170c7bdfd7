/*
 * Two logging paths live here. Trace, error and debug messages go to a platform logger named
 * "PELTELIN", created when the type initializes. WriteLine instead appends raw lines to a file
 * under the user's roaming application data folder, and it only works after Initialize has stored
 * the folder and file names. The platform log file's location comes from the XML logging config
 * named by the MS_BSILOG_CONFIG_FILE configuration variable, with ${...} tokens in it expanded,
 * and OpenLogFile opens that file. LogEx flattens an exception and its inner chain into one error
 * message.
 */
namespace Common
{
    using Bentley.DgnPlatformNET;
    using Bentley.ECSystem.Logging;
    using Bentley.Logging;
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.Text.RegularExpressions;
    using System.Xml;


    class LogUtility
    {
        /// <summary>
        /// Set only by Initialize; WriteLine does nothing while it is false.
        /// </summary>
        private static bool m_isInitialized = false;
        private static string m_logFileName;
        private static string m_organizationName;
        static ILogger s_logger = LoggerManager.CreateLogger("PELTELIN");

        //OpenLogFile
        public static void OpenLogFile()
        {
            // Each failed check shows a WPF error box and returns without opening anything; the
            // checks run in order: logging enabled, config file present, log path resolved.
            if (!BentleyLoggerLogEnabled)
            {
                System.Windows.MessageBox.Show(
                    "Bentley Logger is not enabled.",
                    "Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
                return;
            }
            if (!BentleyLoggerLogFileExists)
            {
                System.Windows.MessageBox.Show(
                    string.Format("Bentley Logger log file {0} does not exist.", BentleyLoggerConfigFile),
                    "Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
                return;
            }
            // Read once into a local because each access to the property opens and re-parses the
            // XML config.
            string bentleyLoggerLogFile = BentleyLoggerLogFile;
            if (String.IsNullOrEmpty(bentleyLoggerLogFile))
            {
                System.Windows.MessageBox.Show(
                    "Bentley Logger log file is not defined.",
                    "Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
                return;
            }
            // Process.Start on a file path opens it with the program Windows associates with its
            // extension.
            Process.Start(bentleyLoggerLogFile);
        }

        // LogFile
        public static string LogFile { get { return BentleyLoggerLogFile; } }

        // AppDataPath - c:\Users\Dev\AppData\Roaming
        public static string AppDataPath { get { return System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData); } }

        // SignsAppLogFileSpec - c:\Users\Dev\AppData\Roaming\PELTELIN\Logs
        public static string SignsAppLogFileSpec { get { return AppDataPath + m_organizationName + "\\Logs"; } }

        // BentleyLoggerConfigFile - c:\ProgramData\Bentley\OpenRoads 2022 Release 47\Configuration\Organization\PELTELIN\PELTELIN_ConfigStation.cfgx
        public static string BentleyLoggerConfigFile { get { return Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("MS_BSILOG_CONFIG_FILE"); } }

        // BentleyLoggerLogFile
        public static string BentleyLoggerLogFile
        {
            get
            {
                string logFile = null;
                // Any failure while opening or parsing the config, such as a missing path or
                // malformed XML, lands in the catch below and yields an empty string.
                try
                {
                    FileInfo fileInfo = new FileInfo(BentleyLoggerConfigFile);
                    if (!fileInfo.Exists)
                        return String.Empty;

                    FileStream fs = fileInfo.Open(FileMode.Open, FileAccess.Read, FileShare.Read);
                    if (fs == null)
                        return String.Empty;

                    XmlDocument doc = new XmlDocument();
                    XmlReaderSettings settings = new XmlReaderSettings();
                    // Ignore lets a config with a DOCTYPE load, since XmlReader settings prohibit
                    // DTDs by default and would throw.
                    settings.DtdProcessing = DtdProcessing.Ignore;
                    XmlReader reader = XmlReader.Create(fs, settings);
                    doc.Load(reader);
                    if (doc == null)
                        return String.Empty;

                    //<appender class="org.apache.log4j.RollingFileAppender">
                    //    <param name = "Append" value="true" />
                    //    <param name = "File" value="${MS_BSILOG_LOGFILE}" />
                    XmlNodeList xmlNodeList0 = doc.GetElementsByTagName("appender");		// for each <appender> tag
                    // Appenders are scanned in document order, stopping at the first
                    // RollingFileAppender that has exactly one File param. One with none or
                    // several File params is skipped and the scan continues.
                    for (int i = 0; i < xmlNodeList0.Count; i++)
                    {
                        XmlElement xmlElement0 = xmlNodeList0[i] as XmlElement;
                        XmlAttribute xmlAttribute0 = xmlElement0.Attributes["class"];      // For <appender>, get attribute named class.
                        if (xmlAttribute0 != null && xmlAttribute0.InnerText == "org.apache.log4j.RollingFileAppender")
                        {
                            XmlNodeList xmlNodeList1 = xmlElement0.SelectNodes("param[@name='File']");  // get <param> attributes.
                            if (xmlNodeList1.Count == 1)
                            {
                                // The value is taken raw, for example "${MS_BSILOG_LOGFILE}", and
                                // expanded after the loop; a param without a value attribute
                                // throws into the catch and gives an empty string.
                                logFile = xmlNodeList1[0].Attributes["value"].Value;
                                break;
                            }
                        }
                    }
                }
                catch (Exception)
                {
                    return String.Empty;
                }

                // No matching appender leaves logFile null, which maps to an empty string, so
                // callers treat empty as unresolved.
                if (logFile == null)
                    return String.Empty;

                return ExpandString(logFile);
            }
        }

        // ExpandString
        static string ExpandString(string input)
        {
            // Matches ${NAME} tokens; group 1 holds the name between the braces.
            Regex rx = new Regex(@"\$\{([^\}]*)\}");
            // Each token becomes the process environment variable of that name, and an unset
            // variable leaves the token text as it was. For example "${TEMP}\x.log" becomes the
            // TEMP path plus "\x.log" only when TEMP is defined.
            return rx.Replace(input, delegate (Match match) { return Environment.GetEnvironmentVariable(match.Groups[1].Value) ?? match.Value; });
        }

        // BentleyLoggerLogFileExists
        public static bool BentleyLoggerLogFileExists { get { return File.Exists(BentleyLoggerConfigFile); } }

        // BentleyLoggerLogEnabled
        public static bool BentleyLoggerLogEnabled { get { return Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("MS_BSILOG_ENABLE") == "1"; } }

        // Initialize
        public static void Initialize(string logFileName, string organizationName)
        {
            // Both arguments are required and must contain a backslash because they are appended
            // straight onto folder paths. For example, organizationName "\Org" and logFileName
            // "\app.log" put WriteLine output in the roaming AppData folder under
            // \Org\Logs\app.log.
            if (String.IsNullOrEmpty(logFileName))  // PELTELINSigns.log
                throw new System.ArgumentNullException("Parameter logFileName cannot be null or emtpy.", "logFileName");
            if (!logFileName.Contains("\\"))
                throw new System.ArgumentException(@"Parameter logFileName must have a folder separator slash \ ");

            if (String.IsNullOrEmpty(organizationName)) // \PELTELIN
                throw new System.ArgumentNullException("Parameter organizationName cannot be null or emtpy.", "organizationName");
            if (!organizationName.Contains("\\"))
                throw new System.ArgumentException(@"Parameter organizationName must have a folder separator slash \ ");

            m_logFileName = logFileName;
            m_organizationName = organizationName;

            // The organization folder is created before its Logs subfolder; CreateNewFolder
            // swallows failures, so initialization still completes and sets the flag.
            CreateNewFolder(AppDataPath + m_organizationName);
            CreateNewFolder(SignsAppLogFileSpec);

            m_isInitialized = true;
        }


        // Helper method to create new folders
        /// <summary>
        /// Creates a new folder under a selected parent folder if the folder does
        /// not exist.
        /// </summary>
        /// <param name="FolderSpec">The fullpath of the folder to create, not the relative path</param>
        /// <returns>true is folder exists already or is successfully created.
        /// false if exception occurred, for example, Permission issues, no Network...</returns>
        public static bool CreateNewFolder(string FolderSpec)
        {
            try
            {
                if (!Directory.Exists(FolderSpec))
                {
                    // CreateDirectory also creates any missing parent folders.
                    Directory.CreateDirectory(FolderSpec);
                }
                return true;
            }
            catch (UnauthorizedAccessException uae) { Console.WriteLine(uae.Message); }
            catch (ArgumentNullException ane) { Console.WriteLine(ane.Message); }
            catch (ArgumentException argex) { Console.WriteLine(argex.Message); }
            catch (PathTooLongException pex) { Console.WriteLine(pex.Message); }
            catch (DirectoryNotFoundException dnfex) { Console.WriteLine(dnfex.Message); }
            catch (IOException ioEx) { Console.WriteLine(ioEx.Message); }
            catch (NotSupportedException nex) { Console.WriteLine(nex.Message); }
            catch (Exception ex) { Console.WriteLine(ex.Message); }
            // Reached only after one of the catches above has printed its message to the console.
            return false;
        }

        public static void WriteLine(string s)
        {
            // Lines written before Initialize are dropped silently.
            if (!m_isInitialized)
                return;

            // Opens in append mode, creating the file on first use, and closes it on every call,
            // so each line reaches disk before returning.
            using (StreamWriter sw = File.AppendText(SignsAppLogFileSpec + m_logFileName))
            {
                sw.WriteLine(s);
            }
        }

        public static void LogEx(Exception ex)
        {
            // The whole exception chain is logged as a single error entry.
            string message = BuildExceptionMessage(ex);
            LogError(message);
        }

        /// <summary>
        /// Log and LogTrace both write at trace level.
        /// </summary>
        public static void Log(string message) { s_logger.trace(message); }
        public static void LogTrace(string message) { s_logger.trace(message); }
        public static void LogError(string message) { s_logger.error(message); }
        public static void LogDebug(string message) { s_logger.debug(message); }

        private static string BuildExceptionMessage(Exception ex)
        {
            System.Text.StringBuilder sb0 = new System.Text.StringBuilder();
            int index = 0;

            // Walks from the outermost exception inward. The outermost is labeled "Base Exception"
            // and each inner one is numbered from 1, so a wrapper with one inner gives "Base
            // Exception" then "Inner Exception # 1". A stack trace is added only when present, and
            // a null argument gives an empty string.
            while (ex != null)
            {
                sb0.AppendLine((index > 0 ? "\nInner Exception # " + index.ToString() + " | " : "\nBase Exception: ")
                    + ex.Message + "\n");

                if (!string.IsNullOrEmpty(ex.StackTrace))
                    sb0.AppendLine("Stack Trace: " + ex.StackTrace + "\n");

                ex = ex.InnerException;
                index++;
            }

            return sb0.ToString();
        }
    }
}
