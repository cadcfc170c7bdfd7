using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
    {
    /// <summary>
    /// The Constructor class managed wrapper of the "native" SFromElementToPoint class 
    /// which is used to calculate spiral or transition connecting an element to a point.
    /// </summary>
    public partial class SFromElementToPoint : IDisposable
        {
        /// <summary>
        /// Returned unchanged by BackElement; the reference is stored, not copied.
        /// </summary>
        private LinearElement m_element1;
        /// <summary>
        /// Holds the spiral definition used by this constructor; the reference is stored, not
        /// copied.
        /// </summary>
        private TransitionLink m_spiralDefinition;
        /// <summary>
        /// Keeps the last status passed to SetError until ResetError sets it back to Success.
        /// GetEvaluationError never clears it.
        /// </summary>
        private ErrorStatus m_errorStatus;

        /// <summary>
        /// Native pointer of class element
        /// </summary>
        private IntPtr m_nativePtr = IntPtr.Zero;

        /// <summary>
        /// Private Constructor
        /// </summary>
        private SFromElementToPoint() : base()
            {
            }

        /// <summary>
        /// Only forwards, so both Dispose branches end in FinalizeCalculatorData.
        /// </summary>
        private void DisposeCalculatorData()
            {
            FinalizeCalculatorData();
            }

        /// <summary>
        /// Get the back hand element that was used in constructor (This is the element without given type)
        /// </summary>
        public LinearElement BackElement { get { return m_element1; } }
        /// <summary>
        /// Get the constructor evaluation error status, if there is any.
        /// </summary>
        /// <returns>The error status</returns>
        public virtual ErrorStatus GetEvaluationError()
            { return m_errorStatus; }
        private void SetError(ErrorStatus error)
            { m_errorStatus = error; }
        private void ResetError()
            { m_errorStatus = ErrorStatus.Success; }

        /// <summary>
        /// Properly free unmanaged memory
        /// </summary>
        /// <param name="disposing">True when called from Dispose</param>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
            // The same release runs whether disposing is true or false.
            if (disposing)
                {
                DisposeCalculatorData();
                }
            else
                {
                FinalizeCalculatorData();
                }
            }

        /// <summary>
        /// Dispose method
        /// </summary>
        public void Dispose()
            {
            // Stops the runtime from calling a finalizer after the calculator data is released.
            Dispose(true);
            GC.SuppressFinalize(this);
            }

        /// <summary>
        ///  Manage a logger
        /// </summary>
        private class Logger
            {
            /// <summary>
            /// Shared by every instance of SFromElementToPoint.
            /// </summary>
            private static ILogger s_logger = null;    /*!< Static logger singleton */

            /// <summary>
            /// Get static logger instance
            /// </summary>
            public static ILogger Log
                {
                get
                    {
                    // Created on the first read of Log, then reused.
                    if (s_logger == null)
                        s_logger = LoggerManager.CreateLogger("ComplexConstructions.SFromElementToPoint"); 
                    return s_logger;
                    }
                }
            }
        }
    }
