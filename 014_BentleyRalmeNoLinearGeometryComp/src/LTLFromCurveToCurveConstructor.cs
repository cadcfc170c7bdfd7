using System;
using System.Runtime.InteropServices;
using System.Windows;
using Bentley.ECSystem;
using Bentley.Logging;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// Straight Line Transition Link From Curve To Curve constructor
    /// </summary>
    public partial class LTLFromCurveToCurveConstructor : IDisposable
    {
        /// <summary>
        /// Logging class
        /// </summary>
        class Logger
        {
            private static ILogger s_logger = null;

            /// <summary>
            /// Logger for the 'ComplexConstructions.LTLFromCurveToCurveConstructor'
            /// namespace.
            /// </summary>
            public static ILogger Log
            {
                get
                {
                    // Created on first read of Log and reused by every later call.
                    if (null == s_logger)
                        s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger ("ComplexConstructions.LTLFromCurveToCurveConstructor");

                    return s_logger;
                }
            }
        };

        #region Member fields
        /// <summary>
        /// The floating element enumeration.
        /// </summary>
        public enum FloatingElement
        {
            ///<summary> None = 0. </summary>
            None,
            ///<summary> BackSpiral = 1. </summary>
            BackSpiral,
            ///<summary> Tangent = 2. </summary>
            Tangent,
            ///<summary> AheadSpiral = 3. </summary>
            AheadSpiral,
            ///<summary> BackAndAheadSpiralRatio = 4. </summary>
            BackAndAheadSpiralRatio,
            ///<summary> TangentAndBackSpiral = 5. </summary>
            TangentAndBackSpiral,
            ///<summary> TangentAndAheadSpiral = 6. </summary>
            TangentAndAheadSpiral,
            // The names the geometry model reads.
            Element2,
            Both,
            Intermediate,
            Error,
            backElement
        };

        // properties
        TransitionLink m_backTransitionLink;
        TransitionLink m_aheadTransitionLink;
        double m_targetRadius;
        /// <summary>
        /// Defaults to None (value 0) until FloatingElem is set, which has no getter.
        /// </summary>
        FloatingElement m_floatingElement;
        ErrorStatus m_errorStatus;
        #endregion

        #region Properties

        /// <summary>
        /// Get evaluation error status.
        /// </summary>
        /// <returns>Return ErrorStatus.</returns>
        public virtual ErrorStatus GetEvaluationError()
        {
            return m_errorStatus;
        }

        /// <summary>
        /// Set error status base on the error code.
        /// </summary>
        /// <param name="error">ErrorStatus</param>
        private void SetError(ErrorStatus error)
        {
            m_errorStatus = error;
        }

        /// <summary>
        /// Reset error status.
        /// </summary>
        private void ResetError()
        {
            m_errorStatus = ErrorStatus.Success;
        }
        #endregion
        
        IntPtr m_nativePtr = System.IntPtr.Zero;
        bool m_isFromCurveToPoint = false;
       
        /// <summary>
        /// Empty constructor for Straight Line Transition Link From Curve To Curve
        /// </summary>
        LTLFromCurveToCurveConstructor ()
        {
        }
       

        /// <summary>
        /// The back end transition link
        /// </summary>
        public TransitionLink BackTransitionLink
        {
            get 
            { 
                return m_backTransitionLink;
            }
            set
            {
                m_backTransitionLink = value;
            }
        }
        /// <summary>
        /// Ahead end transition link
        /// </summary>
        public TransitionLink AheadTransitionLink
        {
            get 
            { 
                return m_aheadTransitionLink;
            }
            set
            {
                m_aheadTransitionLink = value;
            }
        }
        /// <summary>
        /// Target radius end
        /// </summary>
        public double TargetRadius
        {
            get 
            { 
                return m_targetRadius;
            }
            set
            {
                m_targetRadius = value;
            }
        }
        /// <summary>
        /// Floating element
        /// </summary>
        public FloatingElement FloatingElem
        {
            set
            {
                m_floatingElement = value;
            }
        }

        /// <summary>
        /// Get native corresponding complex construction command pointer.
        /// </summary>
        /// <returns>Return corresponding complex construction command native pointer.</returns>
        unsafe IBcComplexConstruction* GetIBcComplexConstruction ()
        {
            // Reinterprets m_nativePtr. While the pointer is still zero this yields a null
            // pointer, which callers must not dereference.
            return (IBcComplexConstruction*)m_nativePtr.ToPointer ();
        }

        /// <summary>
        /// Set native command parameters base on the element stored in this managed element.
        /// </summary>
        /// <param name="fromCurveToCurve">The native pointer.</param>
        unsafe void InitNativeElement (BcTangentConstructor* fromCurveToCurve)
        {
            // Each link is read into a local and pushed to native only when it is set. A null link
            // skips that native call.
            TransitionLink backTransitionLink = m_backTransitionLink;
            if (backTransitionLink != null)
            {
                IBcTransitionLink* t = backTransitionLink.GetNative();
                Module1.BcStrcBackTransition ((BcBaseConstructor*)fromCurveToCurve, t);
            }
            TransitionLink aheadTransitionLink = m_aheadTransitionLink;
            if (aheadTransitionLink != null)
            {
                IBcTransitionLink* t = aheadTransitionLink.GetNative ();
                Module1.BcStrcAheadTransition ((BcBaseConstructor*)fromCurveToCurve, t);
            }
            // Keeps this object reachable until the native calls return, so a finalizer cannot
            // free native state while they run.
            GC.KeepAlive (this);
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
