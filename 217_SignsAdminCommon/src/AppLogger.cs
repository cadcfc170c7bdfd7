/*
 * Appends plain-text log lines to a file under the user's roaming application-data folder. It also
 * offers static helpers that add a timestamp to messages and flatten exception chains before
 * writing them. AppLogger fixes its file path once, in the constructor, and creates the folder
 * tree as needed. Loggers holds one shared AppLogger that any caller can replace, and it drops
 * messages silently while that logger is null. Each write opens, appends to and closes the file,
 * so no file handle is kept between calls.
 */
using System;
using System.Windows;
using System.IO;
namespace SignsAdminCommon
{
    public class AppLogger
    {
        public string SignFolder { get; set; }
        private string m_logFolderName { get; set; }
        public string SignsPath { get; set; }
        /// <summary>
        /// The path is built as
        /// &lt;ApplicationData&gt;\&lt;logFolderName&gt;\Logs\&lt;logFileName&gt;, so folder
        /// "Signs" and file "log.txt" give ...\Signs\Logs\log.txt. Because the folders are created
        /// during construction, the constructor itself can throw on IO errors.
        /// </summary>
        public AppLogger(string logFileName, string logFolderName)
        {       
            this.m_logFolderName = logFolderName;
            this.SignFolder = BuildAppLoggerFolder();
            SignsPath = SignFolder + "\\" + logFileName;
            
        }

        private string BuildAppLoggerFolder()
        {
            string Appdata_local_path = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            if (!Directory.Exists(Appdata_local_path + "\\" + m_logFolderName))
            {
                Directory.CreateDirectory(Appdata_local_path + "\\" + m_logFolderName);
            }

            if (!Directory.Exists(Appdata_local_path + "\\" + m_logFolderName + "\\" + "Logs"))
            {
                Directory.CreateDirectory(Appdata_local_path + "\\" + m_logFolderName + "\\" + "Logs");
            }
            return Appdata_local_path + "\\" + m_logFolderName + "\\" + "Logs";
        }

        public void WriteLine(string s)
        {
            // File.AppendText creates the file when it is absent. IO exceptions are not caught
            // here or in Loggers.Log.
            using (StreamWriter writer = File.AppendText(SignsPath))
            {
                writer.WriteLine(s);
            }            
        }
    }

    public static class Loggers
    {

        public static AppLogger applgr { get; set; }

        public static void Log(string s)
        {
            if(applgr != null)
            {
                // The date and time use the current culture's short formats.
                applgr.WriteLine(DateTime.Now.ToShortDateString() + ", " + DateTime.Now.ToShortTimeString() + ": " + s);
            }
            
        }

        public static void LogEx(Exception ex)
        {
            var sb = new System.Text.StringBuilder();
            int i = 0;
            while (ex != null)
            {
                // The first entry is labelled as the base exception and each inner one is
                // numbered. For example, an exception with one inner gives "Base Exception: ..."
                // and then "Inner Exception # 1 | ...", all written in a single log call.
                sb.AppendLine((i > 0 ? "\nInner Exception # " + i + " | " : "\nBase Exception: ") + ex.Message + "\n");

                if (!string.IsNullOrEmpty(ex.StackTrace))
                {
                    sb.AppendLine("Stack Trace: " + ex.StackTrace + "\n");
                }

                ex = ex.InnerException;

                i++;
            }

            Loggers.Log(sb.ToString());

        }

    }
}
