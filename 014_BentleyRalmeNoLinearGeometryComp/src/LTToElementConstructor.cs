using System;
using System.Runtime.InteropServices;
using System.Windows;
using Bentley.ECSystem;
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// Straignt Line Transition From Straight Line To Straight Line constructor
    /// </summary>
    public partial class LTToElementConstructor : IDisposable
    {
        /// <summary>
        /// Logging class
        /// </summary>
        public class Logger
        {
            private static ILogger s_logger = null;

            /// <summary>
            /// Logger for the 'ComplexConstructions.LTToElementConstructor'
            /// namespace.
            /// </summary>
            public static ILogger Log
            {
                get
                {
                    // Created on first read of Log and reused by every later call.
                    if (null == s_logger)
                        s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger ("ComplexConstructions.LTToElementConstructor");

                    return s_logger;
                }
            }
        };

        IntPtr m_nativePtr = System.IntPtr.Zero;
        TransitionLink m_backTransitionLink;

        /// <summary>
        /// Empty constructor for Straignt Line Transition From Straight Line To Straight Line
        /// </summary>
        LTToElementConstructor ()
        {
        }
        
        /// <summary>
        /// The transition geometry at the back end
        /// </summary>
        public virtual BaseTransitionLink BackTransitionLink
        {
            get 
            { 
                return m_backTransitionLink; 
            }
            set
            {
                // The as cast stores null for any value that is not a TransitionLink, so the
                // getter then returns null.
                m_backTransitionLink = value as TransitionLink;
            }
        }

        /// <summary>
        /// Dispose
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs (UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                FinalizeHelper ();
                return;
            }
            FinalizeNative ();
        }

        #region Memeber Functions
        /// <summary>
        /// Native destructor
        /// </summary>
        void FinalizeHelper ()
        {
            FinalizeNative ();
        }
        #endregion

        #region Implemented interface IDisposable
        /// <summary>
        /// Dispose
        /// </summary>
        public void Dispose ()
        {
            // Releases native state while the object is still fully alive.
            Dispose (true);
            // Suppressing finalization keeps a finalizer from releasing the native state a second
            // time.
            GC.SuppressFinalize (this);
        }
        #endregion
    }
}
