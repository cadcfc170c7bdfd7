using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Linq;

using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;

using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
    {
    /// <summary>
    /// The CFromElementToPoint class natively represents the circular curve constructor class which
    /// is used to calculate curve connecting element and point.
    /// </summary>
    public partial class CFromElementToPoint : IDisposable
        {
        /// <summary>
        /// The given element reference is stored as is, not copied.
        /// </summary>
        private LinearElement m_element1;

        /// <summary>
        /// Geometry .NET end point object
        /// </summary>
        private DPoint3d m_endPoint;

        /// <summary>
        /// Geometry .NET through point object
        /// </summary>
        private DPoint3d m_thruPoint;

        /// <summary>
        /// Both start at 0 until assigned elsewhere in the class.
        /// </summary>
        private double m_Radius;
        private double m_Direction;
        /// <summary>
        /// Keeps the last status passed to SetError until ResetError sets it back to Success.
        /// GetEvaluationError only reads it and never clears it.
        /// </summary>
        private ErrorStatus m_errorStatus;

        /// <summary>
        /// Get the constructor evaluation error status, if there is any.
        /// </summary>
        /// <returns>The error status</returns>
        public virtual ErrorStatus GetEvaluationError()
            { return m_errorStatus; }
        /// <summary>
        /// Set the evaluation error status
        /// </summary>
        /// <param name="error">The error status</param>
        private void SetError(ErrorStatus error)
            { m_errorStatus = error; }
        /// <summary>
        /// Reset the evaluation error status
        /// </summary>
        private void ResetError()
            { m_errorStatus = ErrorStatus.Success; }

        /// <summary>
        /// Native pointer of class element
        /// </summary>
        private IntPtr m_nativePtr = IntPtr.Zero;

        /// <summary>
        /// C# stub
        /// </summary>
        private CFromElementToPoint() : base()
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
        /// In the calculated circular curve, change the sense off bending (from right to left, or vice versa)
        /// </summary>
        /// <param name="hand">The Enum hand: right (0), left (1), straight (auto) (2)</param>
        /// <param name="reverseCurve">reverseCurve flag.</param>
        /// <returns>The solution element</returns>
        public LinearElement GetSolution(Hand hand, bool reverseCurve)
            { return GetSolution(hand, reverseCurve, false); }

        /// <summary>
        /// Set the through point, when using other constructor than 2-points one.
        /// </summary>
        public DPoint3d ThruPoint { set { m_thruPoint = value; } }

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
            /// Shared by every instance of CFromElementToPoint.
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
                        s_logger = LoggerManager.CreateLogger("ComplexConstructions.CFromElementToPoint"); 
                    return s_logger;
                    }
                }
            }
        }
    }
