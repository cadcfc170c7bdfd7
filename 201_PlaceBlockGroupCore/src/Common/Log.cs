using System;
using System.Windows;
using System.IO;
using System.Diagnostics;
using System.Text;

namespace Common
{
    /// <summary>
    /// File-based logger; every write method does nothing until Initialize succeeds.
    /// </summary>
    internal class LogUtility
    {
        private static bool m_isInitialized;
        private static string m_logFileName;
        private static string m_organizationName;

        /// <summary>
        /// Open the Log File in the operating systems default associated program (usually notepad)
        /// </summary>
        public static void OpenLogFile()
        {
            // The path is the Logs folder joined with the file name by plain concatenation, which
            // is why the name must begin with a backslash.
            string logFile = SignsAppLogFileSpec + m_logFileName;
            if ( !File.Exists( logFile ) )
            {
                MessageBox.Show( String.Format( "Logger log file {0} does not exist.", logFile ), "Error", MessageBoxButton.OK, MessageBoxImage.Error );
                return;
            }
            // Opens the file with its associated program via the shell.
            Process.Start( logFile );
        }

        public static string LogFile => SignsAppLogFileSpec + m_logFileName;

        /// <summary>
        /// Return Path of the AppData Folder
        /// </summary>
        public static string AppDataPath => Environment.GetFolderPath( Environment.SpecialFolder.ApplicationData );

        /// <summary>
        /// Return the Path of the log
        /// </summary>
        public static string SignsAppLogFileSpec => AppDataPath + m_organizationName + "\\Logs";

        /// <summary>
        /// Initializes the static Log
        /// </summary>
        public static void Initialize( string logFileName, string organizationName )
        {
            //-- validate that the caller provided logFileName is not empty
            if ( String.IsNullOrEmpty( logFileName ) )
            {
                throw new System.ArgumentNullException( "Parameter logFileName cannot be null or emtpy.", "logFileName" );
            }

            //-- validate that the caller provided a valid path as a file name
            if ( !logFileName.Contains( "\\" ) )
            {
                // The name is appended straight after the Logs folder, so it must carry its own
                // separator, e.g. "\\app.log".
                throw new System.ArgumentException( "Parameter logFileName must have a folder separator slash \\ " );
            }

            //-- validate that the caller provided organizationName is not empty
            if ( String.IsNullOrEmpty( organizationName ) )
            {
                throw new System.ArgumentNullException( "Parameter organizationName cannot be null or emtpy.", "organizationName" );
            }
            if ( !organizationName.Contains( "\\" ) )
            {
                // Likewise the organization name is appended directly to the AppData path, e.g.
                // "\\Org".
                throw new System.ArgumentException( "Parameter organizationName must have a folder separator slash \\ " );
            }

            //-- set the static state in the logger
            m_logFileName = logFileName;
            m_organizationName = organizationName;

            //-- create the organization folder and its Logs folder in AppData/Roaming in the Users context to store a Log
            CreateNewFolder( AppDataPath + m_organizationName );
            // The organization folder is created first so the Logs folder under it has a parent.
            CreateNewFolder( SignsAppLogFileSpec );

            // Set even if a folder could not be created; writes may then throw from
            // File.AppendText.
            m_isInitialized = true;
        }

        /// <summary>
        /// Returns false on any failure after printing the message to the console; it never throws.
        /// </summary>
        public static bool CreateNewFolder( string FolderSpec )
        {
            try
            {
                if ( !Directory.Exists( FolderSpec ) )
                {
                    Directory.CreateDirectory( FolderSpec );
                }
                return true;
            }
            catch ( System.UnauthorizedAccessException unex )
            {
                System.Console.WriteLine( unex.Message );
            }
            catch ( System.ArgumentNullException argnullex )
            {
                System.Console.WriteLine( argnullex.Message );
            }
            catch ( System.ArgumentException argex )
            {
                System.Console.WriteLine( argex.Message );
            }
            catch ( System.IO.PathTooLongException iopathex )
            {
                System.Console.WriteLine( iopathex.Message );
            }
            catch ( System.IO.DirectoryNotFoundException dirnotfoundex )
            {
                System.Console.WriteLine( dirnotfoundex.Message );
            }
            catch ( System.IO.IOException ioex )
            {
                System.Console.WriteLine( ioex.Message );
            }
            catch ( System.NotSupportedException notsupex )
            {
                System.Console.WriteLine( notsupex.Message );
            }
            catch ( Exception ex )
            {
                System.Console.WriteLine( ex.Message );
            }
            return false;
        }

        public static void WriteLine( string s )
        {
            if ( !m_isInitialized )
                return;

            // Opens and closes the file on each line, so nothing is held between calls.
            using ( StreamWriter w = File.AppendText( SignsAppLogFileSpec + m_logFileName ) )
            {
                w.WriteLine( s );
            }
        }

        /// <summary>
        /// Log an exception
        /// </summary>
        /// <param name="ex"></param>
        public static void LogEx( Exception ex )
        {
            LogError( BuildExceptionMessage( ex ) );
        }

        /// <summary>
        /// Log an INFORMATION message
        /// </summary>
        /// <param name="message">The message you want to tag as information.</param>
        public static void Log( string message )
        {
            WriteLine( message );
        }

        /// <summary>
        /// Log an INFORMATION message (the same as Log).
        /// </summary>
        /// <param name="message">The message you want to tag as information.</param>
        public static void LogInfo( string message )
        {
            Log( message );
        }

        /// <summary>
        /// Log a TRACE message
        /// </summary>
        /// <param name="message">The message you want to tag as trace.</param>
        public static void LogTrace( string message )
        {
            // Trace, error and debug all go to the same file with no level tag.
            Log( message );
        }

        /// <summary>
        /// Log an ERROR message
        /// </summary>
        /// <param name="message">The message you want to tag as error.</param>
        public static void LogError( string message )
        {
            Log( message );
        }

        /// <summary>
        /// Log DEBUG message
        /// </summary>
        /// <param name="message">The message you want to tag as debug.</param>
        public static void LogDebug( string message )
        {
            Log( message );
        }

        /// <summary>
        /// Gets an detailed exception message including any and all inner exceptions.
        /// </summary>
        /// <param name="ex">The exception to format into a string</param>
        /// <returns>Returns a string that represents the exception passed in.</returns>
        private static string BuildExceptionMessage( Exception ex )
        {
            StringBuilder sb = new StringBuilder();
            int totalExceptions = 0;
            // Walks the inner-exception chain; the first entry is labelled as the base exception,
            // later ones are numbered from 1.
            while ( ex != null )
            {
                sb.AppendLine( ( totalExceptions > 0 ? "\nInner Exception # " + totalExceptions + " | " : "\nBase Exception: " ) + ex.Message + "\n" );
                if ( !string.IsNullOrEmpty( ex.StackTrace ) )
                {
                    sb.AppendLine( "Stack Trace: " + ex.StackTrace + "\n" );
                }
                ex = ex.InnerException;
                totalExceptions++;
            }
            return sb.ToString();
        }
    }

    internal sealed class LogTest
    {
        public static void Test()
        {
            LogUtility.LogTrace( "LogTest.Test() trace" );

            LogUtility.LogError( "LogTest.Test() error" );

            LogUtility.LogDebug( "LogTest.Test() debug" );
        }
    }

}
