using System;
using System.Runtime.CompilerServices;

namespace Bentley.RalmeNo
    {
    /// <summary>
    /// A parameterless callback with no result, as the exception manager runs it.
    /// </summary>
    public delegate void VoidDelegate ();

    /// <summary>
    /// A parameterless callback with a true/false result, as the exception manager runs it.
    /// </summary>
    public delegate bool BoolDelegate ();

    /// <summary>
    /// How an exception caught in a managed callback is handled (see DetermineExceptionHandlingType).
    /// </summary>
    internal enum ExceptionHandlingType
        {
        /// <summary>Logged (once for a run of the same exception) and execution continues.</summary>
        Soft,
        /// <summary>Shown in the debug dialog and execution continues.</summary>
        Debug,
        /// <summary>The user chose to abort: the exception goes on to the caller.</summary>
        Terminate
        }

    public partial class ExceptionManager
        {
        /// <summary>
        /// Runs method and returns its result. An exception it throws is handled by HandleException
        /// (logged, or shown in debug mode), the cleanup delegate runs and retValue is returned; when
        /// the user chooses to abort in the debug dialog the exception is thrown on to the caller.
        /// </summary>
        public T ManagedCallBack<T> (Func<T> method, VoidDelegate cleanupDelegate = null, T retValue = default (T), string message = "", [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0)
            {
            bool wasInManagedCallback = m_inManagedCallback;
            m_inManagedCallback = true;
            try
                {
                return method ();
                }
            catch (Exception e)
                {
                HandleException (new ExceptionInfoHolder (message, e, memberName, sourceFilePath, sourceLineNumber), cleanupDelegate);
                if (!m_withNativeHandler && m_exceptionHandlingType == ExceptionHandlingType.Terminate)
                    throw;
                return retValue;
                }
            finally
                {
                m_inManagedCallback = wasInManagedCallback;
                }
            }

        /// <summary>
        /// Runs method as ManagedCallBack does, with no cleanup delegate: valueOnException is returned when the method throws
        /// and the exception is handled (the form the formatting library's values call).
        /// </summary>
        public T ManagedCallBack<T> (Func<T> method, T valueOnException, string message = "", [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0)
            {
            return ManagedCallBack<T> (method, null, valueOnException, message, memberName, sourceFilePath, sourceLineNumber);
            }

        /// <summary>
        /// Runs method as ManagedCallBack does, for a method with no result.
        /// </summary>
        public void ManagedVoidCallBack (VoidDelegate method, VoidDelegate cleanupDelegate = null, string message = "", [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0)
            {
            ManagedCallBack<bool> (() => { method (); return true; }, cleanupDelegate, false, message, memberName, sourceFilePath, sourceLineNumber);
            }

        /// <summary>
        /// Runs method as ManagedCallBack does; false when it throws and the exception is handled.
        /// </summary>
        public bool ManagedBoolCallBack (BoolDelegate method, VoidDelegate cleanupDelegate = null, string message = "", [CallerMemberName] string memberName = "",
            [CallerFilePath] string sourceFilePath = "", [CallerLineNumber] int sourceLineNumber = 0)
            {
            return ManagedCallBack<bool> (() => method (), cleanupDelegate, false, message, memberName, sourceFilePath, sourceLineNumber);
            }
        }
    }
