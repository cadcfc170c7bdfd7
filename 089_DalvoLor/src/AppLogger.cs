/*
 * Writes log text to a file under the user's profile folder. The constructor requires both the
 * file name and the relative folder to begin with a backslash, because LogFile joins them to the
 * base folder by plain string concatenation.
 */
using System;
using System.IO;

public class AppLogger
{
    string LogFileName;
    string LogFilePath;

    public AppLogger(string applicationName, string modulName)
    {
        if (!applicationName.StartsWith(@"\"))
            throw new ArgumentException("Log file name must start with the character '\\'!");
        if (!modulName.StartsWith(@"\"))
            throw new ArgumentException("Log relative file path must start with the character '\\'!");

        LogFileName = applicationName;
        LogFilePath = modulName;
    }

    public string LogFile
    {
        get
        {
            string path = System.Environment.GetEnvironmentVariable("UserProfile") +
                          @"\AppData\LocalLow\Bentley\MicroStation\" + LogFilePath;
            // The folder is checked on every read of LogFile, so each Log call recreates it if it
            // was deleted.
            if (!System.IO.Directory.Exists(path))
                System.IO.Directory.CreateDirectory(path);

            return path + LogFileName;
        }
    }

    public void Log(string text)
    {
        File.AppendAllText(LogFile, "\n" + text);
    }
}
