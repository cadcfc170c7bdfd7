/*
 * Sends Trace output to a log file: each constructor creates the file, or empties it if it exists,
 * then adds a TextWriterTraceListener for it to the process-wide Trace.Listeners and writes the
 * title line. WriteLine flushes after every line, so each line reaches the file as soon as it is
 * written.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace PELTELIN.ClearELS
{
    public class AppLogger
    {
        /// <summary>
        /// Stays registered in Trace.Listeners after StartLogger, so it also receives Trace output
        /// written elsewhere in the process.
        /// </summary>
        public TextWriterTraceListener signsListener;

        public AppLogger(string path, string logTitle)
        {
            StartLogger(path);
            WriteLine(logTitle);
        }

        public AppLogger(string logTitle)
        {
            // Writes to %APPDATA%\CADmanage\Logs\Peltelin.ClearELS.log, creating the folders if
            // needed.
            StartLogger(BuildAppLoggerFolder() + @"\Peltelin.ClearELS.log");
            WriteLine(logTitle);
        }

        private void StartLogger(string logFileName)
        {
            // File.Create truncates an existing file of that name, so each new logger starts with
            // an empty log.
            Stream LogFile = File.Create(logFileName);
            signsListener = new TextWriterTraceListener(LogFile);

            Trace.Listeners.Add(signsListener);

        }
        public void WriteLine(string s)
        {

            Trace.WriteLine(s);
            Trace.Flush();

        }

        private string BuildAppLoggerFolder()
        {
            string str = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            if (!Directory.Exists(str + @"\CADmanage"))
                Directory.CreateDirectory(str + @"\CADmanage");
            if (!Directory.Exists(str + @"\CADmanage\Logs"))
                Directory.CreateDirectory(str + @"\CADmanage\Logs");
            return str + @"\CADmanage\Logs";
        }

    }

}
