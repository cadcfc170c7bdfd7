/*
 * Decides how a caught exception is handled: it may show a debug dialog, write a log file under
 * the temp folder, or only post an error message, and it tells the caller whether execution
 * continues. ExceptionInfoHolder carries the exception along with the caller's member, file and
 * line. HandleException passes that holder to DetermineExceptionHandlingType, which may show
 * WarnDialog and then either calls ExceptionLogger.LogException or outputs the holder's message.
 * ExceptionManager is a lazily created singleton whose fields keep state between calls: the
 * previous exception, a re-entrancy flag, the debug flag and a one-shot dialog flag. The
 * native-handler entry points set m_withNativeHandler before forwarding, and that flag changes
 * both the dialog and the return value.
 */
using Bentley.DgnPlatformNET;
using Bentley.PowerPlatform;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Bentley.RalmeNo
    {
    /// <summary>
    /// Only static members are used, and the private constructor prevents instances.
    /// </summary>
    public sealed class ExceptionLogger
        {
        private ExceptionLogger ()
            {
            }

        /// <summary>
        /// The returned name becomes one folder level of the log path built in LogException.
        /// </summary>
        public static string GetAppName ()
            {
            // Attempt to add an application name to the file path of exception logs to make them more identifiable.
            return Resx.ProductNames_ProductShortName;
            }

        private static void WriteException (StreamWriter ts, Exception e, bool innerException = false)
            {
            // Recursing before writing puts the innermost exception first in the file, and its
            // enclosing exceptions follow outward.
            if (e.InnerException != null)
                {
                WriteException (ts, e.InnerException, true);
                }

            ts.WriteLine ();
            ts.WriteLine ("================================================================================");
            // Only the outermost call passes false, so only the last block written is labelled
            // plain "Exception".
            if (innerException)
                {
                ts.WriteLine ("Inner Exception : " + e.Message);
                }
            else
                {
                ts.WriteLine ("Exception : " + e.Message);
                }
            ts.WriteLine ();
            ts.WriteLine ("In Assembly : " + e.Source);
            ts.WriteLine ();
            ts.WriteLine ("Stack Trace :");
            ts.WriteLine (e.StackTrace);
            }

        // don't call the ExceptionLogger.LogException directly, this is hooked up via the exception manager.
        internal static void LogException (ExceptionInfoHolder info)
            {
            try
                {
                Exception e = info.Exception;
                // The result has the form <temp>\Bentley\<app name>\CifExceptions. CreateDirectory
                // does nothing if the folder already exists.
                string filePath = Path.Combine (Path.GetTempPath (), "Bentley", GetAppName (), "CifExceptions");
                Directory.CreateDirectory (filePath);

                // The name carries the local time to the second, for example
                // Exception-20240131-142507.log.
                filePath = Path.Combine (filePath, string.Format ("Exception-{0:yyyyMMdd'-'HHmmss}.log", DateTime.Now));

                FileStream fs = File.Create (filePath);
                StreamWriter ts = new StreamWriter (fs);
                try
                    {
                    // Caller member and file come from the holder's caller-info values. The line
                    // number is not written here.
                    ts.WriteLine ("Exception caught in source file " + info.SourceFilePath + " at method " + info.MemberName);
                    WriteException (ts, e);
                    }
                finally
                    {
                    // Closing the writer flushes the text and also closes the underlying
                    // FileStream.
                    ts.Close ();
                    }

                // This runs only after the file has been written and closed, so the reported path
                // points to a complete log.
                NotificationManager.OutputErrorMessage ("Exception Logged to " + filePath);
                }
            catch
                {
                // Not much we can here if we get an exception, possibly the user has no file writing permissions in their temp folder
                }
            }
        }

    /// <summary>
    /// The caller-info attributes fill member, file and line at the construction site, so a holder
    /// made inside a method records that method rather than this class.
    /// </summary>
    public sealed class ExceptionInfoHolder
        {
        public string MemberName { get; private set; }
        public string SourceFilePath { get; private set; }
        public int SourceLineNumber { get; private set; }
        public Exception Exception { get; private set; }

        public string ErrorMessage { get; private set; }

        public ExceptionInfoHolder (string errorMessage, Exception e, [CallerMemberName] string memberName = "", [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0)
            {
            this.MemberName = memberName;
            this.SourceFilePath = sourceFilePath;
            this.SourceLineNumber = sourceLineNumber;

            this.Exception = e;

            this.ErrorMessage = errorMessage;
            }

        /// <summary>
        /// ErrorMessage stays null here, and DetermineExceptionHandlingType then posts no message
        /// for an exception it does not log.
        /// </summary>
        public ExceptionInfoHolder (Exception e, [CallerMemberName] string memberName = "", [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0)
            {
            this.MemberName = memberName;
            this.SourceFilePath = sourceFilePath;
            this.SourceLineNumber = sourceLineNumber;

            this.Exception = e;
            }
        }

#pragma warning disable CA1032 // Implement standard exception constructors
#pragma warning disable CA1041 // Provide ObsoleteAttribute message

    /// <summary>
    /// Class that is responsible for displaying exceptions or forwarding them to the global exception handler.
    /// </summary>
    public partial class ExceptionManager
        {
        #region Private Members
        static ExceptionManager s_instance;

        /// <summary>
        /// Holds the last exception seen by DetermineExceptionHandlingType. A repeat is detected by
        /// comparing stack trace strings, not object identity.
        /// </summary>
        Exception m_previousException = null;
        /// <summary>
        /// Set only when a native-handler exception was not soft. GetCurrentException hands it out,
        /// and the next non-headless HandleException clears it.
        /// </summary>
        Exception m_currentException = null;

        /// <summary>
        /// Re-entrancy guard: an exception raised while one is being handled returns true at once
        /// and gets no dialog or log.
        /// </summary>
        bool m_inExceptionHandling;
        bool m_inManagedCallback = false;
        bool m_withNativeHandler;

        ExceptionHandlingType m_exceptionHandlingType;
        /// <summary>
        /// Starts true, so the first exception in debug mode always shows the dialog, even if it
        /// repeats an earlier trace.
        /// </summary>
        bool m_forceDisplayNextWarningDialog = true;
        /// <summary>
        /// Null until the first HandleException call. The headless check then runs once and is
        /// cached for the life of the singleton.
        /// </summary>
        bool? m_headlessMode = null;
        /// <summary>
        /// Debug mode starts on only when that configuration variable is defined and true. The
        /// Force methods override it later.
        /// </summary>
        bool m_debugMode = ConfigurationManager.IsVariableDefinedAndTrue ("_CIF_FORCEEXCEPTIONDIALOG");
        #endregion // Private Members

        #region Public Methods
        private ExceptionManager ()
            {
            }

        /// <summary>
        /// Gets the ExceptionManager singleton instance.
        /// </summary>
        public static ExceptionManager Instance
            {
            get
                {
                if (s_instance == null)
                    s_instance = new ExceptionManager ();

                return s_instance;
                }
            }

        /// <summary>
        /// Builds the same inner-first order as ExceptionLogger.WriteException. For an outer
        /// exception with one inner, the result is "\nInner Exception : …" followed by "\nException
        /// : …", each with its own separator line and trace.
        /// </summary>
        private string ConcatStackTrace (Exception e, bool innerException)
            {
            string stackTrace = string.Empty;
            if (e.InnerException != null)
                {
                stackTrace = ConcatStackTrace (e.InnerException, innerException: true);
                }
            stackTrace += "\n";

            if (innerException)
                {
                stackTrace += "Inner ";
                }

            stackTrace += "Exception : " + e.Message + "\n==================================================\n" + e.StackTrace + "\n";

            return stackTrace;
            }

        private bool WarnDialog (ExceptionInfoHolder info)
            {
            // With a native handler the dialog has only OK and always reports Debug. Without one,
            // Cancel can turn the result into Terminate.
            var retVal = this.m_withNativeHandler;
            if (retVal)
                {
                var caption = "Exception Handled";
                // Zero means no MessageBoxOptions flags are set.
                var options = (MessageBoxOptions)0;
                string message = "This dialog box is displayed in DEBUG mode only."
                    + "\nEnd user will not see it but as developers we need to address the issue.";
                message += "\n" + ConcatStackTrace (info.Exception, false);
                string addendum = "An exception log with native stack is going to be generated. " +
                    "\nIf the debugger is not present a minidump will be generated.";
                message += "\n" + addendum;
                var result = DialogResult.OK;

                result = MessageBox.Show (message, caption, MessageBoxButtons.OK, MessageBoxIcon.None,
                        MessageBoxDefaultButton.Button1, options);
                return true;
                }

            var caption2 = "Exception Handled";
            var options2 = (MessageBoxOptions)0;
            string message2 = "This dialog box is displayed in DEBUG mode only."
                + "\nEnd user will not see it but as developers we need to address the issue.";
            string button1 = "\t[OK]\t = Handle Exception and Continue. A log file will be created. Its path is logged in message center.";
            string button2 = "\t[Cancel]\t = Abort and create standard exception.log.";
            message2 += "\n" + ConcatStackTrace (info.Exception, false) + "\n" + button1 + "\n" + button2;
            var result2 = MessageBox.Show (message2, caption2, MessageBoxButtons.OKCancel, MessageBoxIcon.None,
                        MessageBoxDefaultButton.Button1, options2);
            // Cancel maps to false, which DetermineExceptionHandlingType turns into Terminate.
            if (result2 == DialogResult.Cancel)
                return false;
            return true;
            }

        /// <summary>
        /// Forces the exception manager into debug mode.
        /// </summary>
        public void ForceDebugMode ()
            {
            m_debugMode = true;
            }

        /// <summary>
        /// Forces the exception manager into release mode.
        /// </summary>
        public void ForceReleaseMode ()
            {
            m_debugMode = false;
            }

        public bool InDebugMode
            {
            get { return m_debugMode; }
            }

        public void ForceDisplayNextDebugWarningDialog ()
            {
            m_forceDisplayNextWarningDialog = true;
            }
        #endregion // Public Methods

        #region Private Methods

        // This determines how to handle / react to an exception. There are 3 different modes to handle an exception.
        // 1. Debug ( Not headless only ) - This will spawn a dialog for native exceptions and create the appropriate logs. For managed exceptions, return to the caller to handle further.
        // 2. Headless - This will just create a managed or native log for the exception and continue execution.
        // 3. Terminate - This will just return to the caller.
        ExceptionHandlingType DetermineExceptionHandlingType (ExceptionInfoHolder info)
            {
            var retVal = ExceptionHandlingType.Soft;
            // Compared by stack trace text, so the same throw site hit again counts as a repeat
            // even if it is a new exception object.
            var sameAsPrevious = (m_previousException != null) && (info.Exception.StackTrace == m_previousException.StackTrace);
            // The dialog appears in debug mode for a new trace, or once after
            // ForceDisplayNextDebugWarningDialog. The one-shot flag is cleared on every call,
            // whether or not a dialog is shown.
            var debug = m_debugMode && (m_forceDisplayNextWarningDialog || !sameAsPrevious)
                ;
            m_forceDisplayNextWarningDialog = false;
            if (debug)
                {
                var result = WarnDialog (info);
                if (result)
                    retVal = ExceptionHandlingType.Debug;
                else
                    retVal = ExceptionHandlingType.Terminate;
                }

            // Worked case in release mode: the first exception is Soft and new, so it is logged. A
            // second one with the same trace is Soft but repeated, so it only posts ErrorMessage
            // if one exists. Terminate never writes a log, and neither does Debug with a native
            // handler.
            var log = (retVal == ExceptionHandlingType.Debug && !m_withNativeHandler) || (retVal == ExceptionHandlingType.Soft && !sameAsPrevious)
                ;
            if (log)
                ExceptionLogger.LogException (info);
            else
                {
                bool hasMessage = !string.IsNullOrEmpty (info.ErrorMessage);
                if (hasMessage)
                    NotificationManager.OutputErrorMessage (info.ErrorMessage);
                }

            // Updated on every call, so only consecutive repeats are suppressed. A, B, A logs all
            // three.
            m_previousException = info.Exception;
            return retVal;
            }

        public Exception GetCurrentException ()
            {
            return m_currentException;
            }

        //Returns true if the execution should continue (C++), false otherwise (C#)
        private bool HandleException (ExceptionInfoHolder info, VoidDelegate cleanupDelegate)
            {
            // Headless means any loaded assembly whose full name contains the given text.
            if (!m_headlessMode.HasValue)
                m_headlessMode = IsAssemblyLoaded ("Bentley.Orchestrator", out _);
            // Headless handling always logs, runs the cleanup delegate and continues. It skips the
            // dialog, the duplicate check and the re-entrancy guard.
            if (m_headlessMode.Value)
                {
                ExceptionLogger.LogException (info);
                if (cleanupDelegate != null)
                    cleanupDelegate ();
                return true;
                }

            m_currentException = null;
            if (m_inExceptionHandling)
                return true;

            try
                {
                m_inExceptionHandling = true;
                m_exceptionHandlingType = DetermineExceptionHandlingType (info);
                // Cleanup runs after the handling type is decided, so it comes after any dialog or
                // log.
                if (cleanupDelegate != null)
                    cleanupDelegate ();
                // Only the native-handler path can return false: Debug or Terminate records the
                // exception for GetCurrentException and asks the caller not to continue.
                if (m_withNativeHandler)
                    {
                    if (m_exceptionHandlingType == ExceptionHandlingType.Soft)
                        return true;

                    m_currentException = info.Exception;
                    return false;
                    }
                }
            finally
                {
                // Runs on every exit from the try, including the early returns, so the guard never
                // stays set.
                m_inExceptionHandling = false;
                }

            return true;
            }

        private bool IsAssemblyLoaded (string partialName, out Assembly lAssembly)
            {
            var loadedAssemblies = System.AppDomain.CurrentDomain.GetAssemblies ();
            lAssembly = null;
            foreach (var lAssembly2 in loadedAssemblies)
                {
                // A substring match on FullName, which includes version and culture. The first
                // matching assembly is returned.
                if (lAssembly2.FullName.Contains (partialName))
                    {
                    lAssembly = lAssembly2;
                    return true;
                    }
                }

            return false;
            }
        #endregion// Private Methods

        #region Internal Methods
        public T ManagedCallBackWithNativeHandler<T> (Func<T> method, VoidDelegate cleanupDelegate, T retValue, string message = "", [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0)
            {
            // When already inside a managed callback, the method runs directly without this
            // handler and without changing m_withNativeHandler.
            if (m_inManagedCallback)
                return method ();

            // Set before forwarding so that WarnDialog and HandleException take their
            // native-handler branches for this call.
            m_withNativeHandler = true;
            return this.ManagedCallBack<T> (method, cleanupDelegate, retValue, message, memberName, sourceFilePath, sourceLineNumber);
            }

        public void ManagedVoidCallBackWithNativeHandler (VoidDelegate method, VoidDelegate cleanupDelegate, string message = "", [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0)
            {
            // Mirrors the generic version: nested calls bypass the handling and just invoke the
            // method.
            if (m_inManagedCallback)
                {
                method ();
                return;
                }

            m_withNativeHandler = true;
            this.ManagedVoidCallBack (method, cleanupDelegate, message, memberName, sourceFilePath, sourceLineNumber);
            }

        #endregion // Internal Methods
        }// class ExceptionManager
    }
