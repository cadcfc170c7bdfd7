using System;
using System.Runtime.InteropServices;
using Bentley.ECSystem;
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// Straight Line Transition Link Curve Line Transition Link From Curve To Curve Constructor
    /// </summary>
    public partial class LTLCLTLFromCurveToCurveConstructor : ICurveComplexConstructionConstructor, IDisposable
    {
        /// <summary>
        /// Logging class
        /// </summary>
        class Logger
        {
            /// <summary>
            /// Created on first read of Log and reused by every later call.
            /// </summary>
            private static ILogger s_logger = null;

            /// <summary>
            /// Logger for the 'ComplexConstructions.LTLCLTLFromCurveToCurveConstructor'
            /// namespace.
            /// </summary>
            public static ILogger Log
            {
                get
                {
                    if (null == s_logger)
                        s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger ("ComplexConstructions.LTLCLTLFromCurveToCurveConstructor");

                    return s_logger;
                }
            }
        };

        #region Member fields
        /// <summary>
        /// The floating parameter enumeration.
        /// </summary>
        public enum FloatingParameter
        {
            ///<summary> None = 0. </summary>
            None,
            ///<summary> SCurveBackTransition = 1. </summary>
            SCurveBackTransition,
            ///<summary> SCurveAheadTransition = 2. </summary>
            SCurveAheadTransition,
            ///<summary> SCurveTransitionRatio = 3. </summary>
            SCurveTransitionRatio
        };
        IntPtr m_cstrc;
        BaseTransitionLink m_firstTransitionLink;
        BaseTransitionLink m_secondTransitionLink;
        bool m_backIsReverse;
        bool m_aheadIsReverse;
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
        /// Empty constructor for Straight Line Transition Link Curve Line Transition Link From Curve To Curve
        /// </summary>
        LTLCLTLFromCurveToCurveConstructor ()
        {
        }
        /// <summary>
        /// Standard constructor for Straight Line Transition Link Curve Line Transition Link From Curve To Curve
        /// </summary>
        public LTLCLTLFromCurveToCurveConstructor (CircularArc element1P, CircularArc element2P)
        {
            Initialize(element1P, element2P);
        }

        /// <summary>
        /// Mirrors each side of the selection: LeftLeft and RightRight swap, and so do LeftRight
        /// and RightLeft. Calling it twice returns the input, and any other value comes back
        /// unchanged.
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
                case SolutionSelection.LeftRight:
                    oSolSelection = SolutionSelection.RightLeft;
                    break;
                case SolutionSelection.RightLeft:              
                    oSolSelection = SolutionSelection.LeftRight;
                    break;
                default:
                    break;
            }
            return oSolSelection;
        }
        /// <summary>
        /// The transition geometry at the back end and back SCurve
        /// </summary>
        public TransitionLink BackSCurveBackTransitionLink
        {
            get
            {
                // A complex link yields its back half. A plain TransitionLink is returned itself,
                // so this getter also works when the back end has no S-curve.
                if (m_firstTransitionLink is ComplexTransitionLink bts)
                    return bts.BackTransitionLink;
                return m_firstTransitionLink as TransitionLink;
            }
            set
            {
                // The value is ignored when the first link is not a ComplexTransitionLink.
                if (m_firstTransitionLink is ComplexTransitionLink complexTransitionLink)
                    complexTransitionLink.BackTransitionLink = value;
            }
        }
        /// <summary>
        /// The transition geometry at the back end and Ahead SCurve
        /// </summary>
        public TransitionLink BackSCurveAheadTransitionLink
        {
            get
            {
                if (m_firstTransitionLink is ComplexTransitionLink bts)
                    return bts.AheadTransitionLink;
                // A plain link has no ahead S-curve half, so this is null, unlike the back-half
                // getter.
                return null;
            }
            set
            {
                // Same as the back setter: the value is ignored if the first link is not
                // complex.
                if (m_firstTransitionLink is ComplexTransitionLink complexTransitionLink)
                    complexTransitionLink.AheadTransitionLink = value;
            }
        }
        /// <summary>
        /// The transition geometry at the Ahead end and back SCurve
        /// </summary>
        public TransitionLink AheadSCurveBackTransitionLink
        {
            get
            {
                if (m_secondTransitionLink is ComplexTransitionLink ats)
                    return ats.BackTransitionLink;
                // Without a complex link at the ahead end there is no back S-curve half.
                return null;
            }
            set
            {
                // The ahead-end setters ignore the value when the second link is not complex. They
                // do not throw.
                if (m_secondTransitionLink is ComplexTransitionLink ats)
                    ats.BackTransitionLink = value;
            }
        }
        /// <summary>
        /// The transition geometry at the Ahead end and Ahead SCurve
        /// </summary>
        public TransitionLink AheadSCurveAheadTransitionLink
        {
            get
            {
                if (m_secondTransitionLink is ComplexTransitionLink ats)
                    return ats.AheadTransitionLink;
                // A plain link at the ahead end is returned itself, matching the back-end getter
                // above.
                return m_secondTransitionLink as TransitionLink;
            }
            set
            {
                if (m_secondTransitionLink is ComplexTransitionLink ats)
                    ats.AheadTransitionLink = value;
            }
        }

        /// <summary>
        /// The transition geometry at the back end
        /// </summary>
        public virtual BaseTransitionLink BackTransitionLink
        {
            get 
            { 
                return m_firstTransitionLink; 
            }
            set
            {
                // Stored as given. The S-curve properties above check at read time whether it is
                // complex.
                m_firstTransitionLink = value;
            }
        }
        /// <summary>
        /// The transition geometry at ahead end
        /// </summary>
        public virtual BaseTransitionLink AheadTransitionLink
        {
            get 
            { 
                return m_secondTransitionLink; 
            }
            set
            {
                m_secondTransitionLink = value; 
            }
        }
        /// <summary>
        /// True if back end curve need to be reverse.
        /// </summary>
        public virtual bool BackIsReverseCurve
        {
            [return: MarshalAs (UnmanagedType.U1)]
            get
            {
                return m_backIsReverse;
            }
            [param: MarshalAs (UnmanagedType.U1)]
            set
            {
                m_backIsReverse = value;
            }
        }
        /// <summary>
        /// True if ahead end curve need to be reverse.
        /// </summary>
        public virtual bool AheadIsReverseCurve
        {
            [return: MarshalAs (UnmanagedType.U1)]
            get
            {
                return m_aheadIsReverse;
            }
            [param: MarshalAs (UnmanagedType.U1)]
            set
            {
                m_aheadIsReverse = value;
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
