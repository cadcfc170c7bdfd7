using System;
using System.Runtime.InteropServices;
using Bentley.ECSystem;
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// Straight Line Curve Line From Curve To Curve constructor
    /// </summary>
    public partial class LCLFromCurveToCurveConstructor : ICurveComplexConstructionConstructor, IDisposable
    {
        /// <summary>
        /// Logging class
        /// </summary>
        class Logger
        {
            private static ILogger s_logger = null;

            /// <summary>
            /// Logger for the 'ComplexConstructions.LCLFromCurveToCurveConstructor'
            /// namespace.
            /// </summary>
            public static ILogger Log
            {
                get
                {
                    if (null == s_logger)
                        s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger ("ComplexConstructions.LCLFromCurveToCurveConstructor");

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
            ///<summary> BackTransition = 1. </summary>
            BackTransition,
            ///<summary> CurveLength = 2. </summary>
            CurveLength,
            ///<summary> AheadTransition = 3. </summary>
            AheadTransition,
            ///<summary> BackAndAheadTransitionRatio = 4. </summary>
            BackAndAheadTransitionRatio,
            ///<summary> CurveLengthAndBackSpiral = 5. </summary>
            CurveLengthAndBackSpiral,
            ///<summary> CurveLengthAndAheadSpiral = 6. </summary>
            CurveLengthAndAheadSpiral
        };

        TransitionLink m_backTransitionLink;
        TransitionLink m_aheadTransitionLink; 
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

        /// <summary>
        /// Empty constructor for Straight Line Curve Line From Curve To Curve
        /// </summary>
        LCLFromCurveToCurveConstructor ()
        {
        }
       
        /// <summary>
        /// Only the same-side pairs swap: LeftLeft and RightRight. LeftRight, RightLeft and any
        /// other value pass through unchanged, unlike the S-curve constructor's reversal.
        /// </summary>
        public virtual SolutionSelection GetSolutionSelectionValueOnReverse (SolutionSelection solSelection)
        {
            SolutionSelection oSolSelection = solSelection;
            switch (solSelection)
            {
                case SolutionSelection.LeftLeft:
                    oSolSelection = SolutionSelection.RightRight;
                    break;
                case SolutionSelection.RightRight:
                    oSolSelection = SolutionSelection.LeftLeft;
                    break;
                default:
                    break;
            }
            return oSolSelection;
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
                // getter then returns null rather than the value that was set.
                m_backTransitionLink = value as TransitionLink;
            }
        }
        /// <summary>
        /// The transition geometry at ahead end
        /// </summary>
        public virtual BaseTransitionLink AheadTransitionLink
        {
            get 
            { 
                return m_aheadTransitionLink; 
            }
            set
            {
                // Same rule as the back end: a value that is not a TransitionLink is stored as
                // null.
                m_aheadTransitionLink = value as TransitionLink; 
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
