/*
 * Keeps a plain text log under the user's roaming AppData folder. Initialize stores the file and
 * folder fragments, creates the folders and switches logging on. After that, each Log, LogTrace,
 * LogError, LogDebug or LogEx call appends through WriteLine, and until then every write is
 * silently dropped. LogEx expands an exception chain into one text block, OpenLogFile shows the
 * file in Notepad, and LogTest writes one line per level.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Windows;

namespace Common
{
  class LogUtility
  {
    public static void OpenLogFile()
    {
      // appdata/organization/logs/pathname
      string LogFile = SignsAppLogFileSpec + m_logFileName;

      // Any doubled backslash is first collapsed to one, then every backslash is doubled, so
      // separators written as one or two backslashes both end up as two.
      LogFile = LogFile.Replace("\\\\", "\\");
      LogFile = LogFile.Replace("\\", "\\\\");
      WriteLine(">>OpenLogFile: " + LogFile);
      // A missing file is reported in an error box instead of launching Notepad.
      if (!File.Exists(LogFile))
      {
        MessageBox.Show(string.Format("Logger log file {0} does not exist.",
            LogFile),
            "Error",
            MessageBoxButton.OK,
            MessageBoxImage.Error);
      }
      else
      {
        Process.Start("notepad.exe", LogFile);
      }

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
      get { return System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData); }
    }
    public static string SignsAppLogFileSpec
    {
      // Paths are joined by plain concatenation, which is why Initialize requires backslashes in
      // both fragments: organization "\Org" and file "\tool.log" give AppData +
      // "\Org\Logs\tool.log".
      get { return AppDataPath + m_organizationName + "\\Logs"; }
    }
    /// <summary>
    /// All arguments are checked before any field changes, so a rejected call leaves the logger as
    /// it was.
    /// </summary>
    public static void Initialize(string logFileName, string organizationName)
    {
      if (string.IsNullOrEmpty(logFileName))
        throw new ArgumentNullException("Parameter logFileName cannot be null or emtpy.", "logFileName");
      if (!logFileName.Contains("\\"))
        throw new ArgumentException("Parameter logFileName must have a folder separator slash \\ ");
      if (string.IsNullOrEmpty(organizationName))
        throw new ArgumentNullException("Parameter organizationName cannot be null or emtpy.", "organizationName");
      if (!organizationName.Contains("\\"))
        throw new ArgumentException("Parameter organizationName must have a folder separator slash \\ ");
      m_logFileName = logFileName;
      m_organizationName = organizationName;
      CreateNewFolder(AppDataPath + m_organizationName);
      CreateNewFolder(SignsAppLogFileSpec);
      m_isInitialized = true;
    }
    /// <summary>
    /// Returns true when the folder already exists or was created; any exception is printed to the
    /// console and becomes false.
    /// </summary>
    public static bool CreateNewFolder(string FolderSpec)
    {
      try
      {
        // Determine whether the directory exists.
        if (!Directory.Exists(FolderSpec))
        {
          Directory.CreateDirectory(FolderSpec);
        }
        return true;
      }
      catch (System.UnauthorizedAccessException ea)
      {
        System.Console.WriteLine(ea.Message);
      }
      catch (System.ArgumentNullException ean)
      {
        System.Console.WriteLine(ean.Message);
      }
      catch (System.ArgumentException eaa)
      {
        System.Console.WriteLine(eaa.Message);
      }
      catch (System.IO.PathTooLongException epl)
      {
        System.Console.WriteLine(epl.Message);
      }
      catch (System.IO.DirectoryNotFoundException eix)
      {
        System.Console.WriteLine(eix.Message);
      }
      catch (System.IO.IOException ei)
      {
        System.Console.WriteLine(ei.Message);
      }
      catch (System.NotSupportedException en)
      {
        System.Console.WriteLine(en.Message);
      }
      catch (Exception e)
      {
        System.Console.WriteLine(e.Message);
      }
      return false;
    }
    public static void WriteLine(string s)
    {
      if (!m_isInitialized) return;

      string LogFile = "";

      LogFile = SignsAppLogFileSpec + m_logFileName;
      // The file is opened, appended to and closed for each line, and AppendText creates it if it
      // does not exist yet.
      using (StreamWriter sw = File.AppendText(LogFile))
      {
        sw.WriteLine(s);
      }
    }

    public static void LogEx(Exception ex)
    {
      LogError(BuildExceptionMessage(ex));
    }
    // LogTrace, LogError, LogDebug
    // Commonly used log style

    public static void Log(string message)
    {
      WriteLine(message);
    }
    /// <summary>
    /// LogTrace, LogError and LogDebug forward unchanged to Log, so entries carry no level marker.
    /// </summary>
    public static void LogTrace(string message)
    {
      Log(message);
    }
    public static void LogError(string message)
    {
      Log(message);
    }
    public static void LogDebug(string message)
    {
      Log(message);
    }

    // Helper function to build exception message
    private static string BuildExceptionMessage(Exception ex)
    {
      StringBuilder sbMsg = new StringBuilder();
      int exLevel = 0;

      while (ex != null)
      {
        // Level 0 is labeled "Base Exception" and each deeper one "Inner Exception # n". An
        // exception wrapping one inner exception therefore yields two blocks, base then #1, each
        // followed by its stack trace when one exists.
        sbMsg.AppendLine((exLevel > 0 ? "\nInner Exception # " + exLevel.ToString() + " | " : "\nBase Exception: ") + ex.Message + "\n");
        if (!string.IsNullOrEmpty(ex.StackTrace))
        {
          sbMsg.AppendLine("Stack Trace: " + ex.StackTrace + "\n");
        }
        ex = ex.InnerException;
        exLevel++;
      }
      return sbMsg.ToString();
    }

    /// <summary>
    /// Set only by a successful Initialize and checked by WriteLine before every write.
    /// </summary>
    private static bool m_isInitialized;
    private static string m_logFileName;
    private static string m_organizationName;
  }
  /// <summary>
  /// LogUtility log file tester
  /// </summary>
  sealed class LogTest
  {
    public static void Test()
    {
      LogUtility.LogTrace("LogTest.Test() trace");

      LogUtility.LogError("LogTest.Test() error");

      LogUtility.LogDebug("LogTest.Test() debug");
    }
  }
}
