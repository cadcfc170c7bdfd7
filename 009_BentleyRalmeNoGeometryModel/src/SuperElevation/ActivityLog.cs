/*
 * Writes lines of text to a log file opened at construction, each optionally prefixed with the
 * current date and time, and also passes every line to SuperElevationHelpers.ShowInfoMessage. The
 * calls go in this order: construct with a path, call WriteLine any number of times, then Close.
 */
using System;
using System.Windows.Forms;
using System.IO;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    //
    // Activity Log is a log file that your
    // able to use in SuperElevation.cs
    //
    // - path  - is the full path of the log file
    //
    // Usage:
    //
    // ActivityLog activityLog = new ActivityLog(@"m_activityTestFile.txt");
    // activityLog.WriteLine("Hi");
    // activityLog.Close(); 
    public class ActivityLog
    {
        private System.IO.StreamWriter mStreamWriter;
        private String mLogFileAndPath = String.Empty;
        private bool mIncludeDateAndTime;

        public String LogFileAndPath
        {
            get { return mLogFileAndPath; }
        }

        public bool IncludeDateAndTime
        {
            get { return mIncludeDateAndTime; }
            set { mIncludeDateAndTime = value; }
        }

        public ActivityLog(string path)
        {
            try
            {
                // StreamWriter(path) creates the file, or overwrites it if it already exists.
                mStreamWriter = new System.IO.StreamWriter(path);
            }
            catch (Exception e)
            {
                // Only the message text survives; the original exception is not attached as an
                // inner exception.
                throw new Exception("Failed to create log file: " + e.Message);
            }

            mLogFileAndPath = path;
            mIncludeDateAndTime = false;
        }

        public void WriteLine(string msg)
        {
            if (mIncludeDateAndTime)
            {
                // DateTime.Now is formatted with the current culture, followed by a colon and the
                // message.
                mStreamWriter.WriteLine("{0}: {1}", DateTime.Now, msg);
            }
            else
            {
                mStreamWriter.WriteLine("{0}", msg);
            }

            SuperElevationHelpers.ShowInfoMessage(msg, msg, false);
        }

        public void Close()
        {
            mStreamWriter.Close();
        }
    }
}
