using System;
using System.Runtime.InteropServices;
using Bentley.ECSystem;
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// Straight Line Curve Line Transition Link From Any Element To Curve constructor
    /// </summary>
    public partial class TLCLTLFromAnyToCurveConstructor : IFilletConstructor, IDisposable
    {
        IntPtr m_cstrc;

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
            /// Logger for the 'ComplexConstructions.TLCLTLFromAnyToCurveConstructor'
            /// namespace.
            /// </summary>
            public static ILogger Log
            {
                get
                {
                    if (null == s_logger)
                        s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger ("ComplexConstructions.TLCLTLFromAnyToCurveConstructor");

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
            ///<summary> MiddleCurveRadius = 0. </summary>
            MiddleCurveRadius,
            ///<summary> BackTransition = 1. </summary>
            BackTransition,
            ///<summary> SCurveAheadTransition = 2. </summary>
            SCurveAheadTransition,
            ///<summary> SCurveTransitionRatio = 3. </summary>
            SCurveTransitionRatio
        };

        Taper m_backTaper;
        BaseTransitionLink m_firstTransitionLink;
        BaseTransitionLink m_secondTransitionLink;
        LinearElement m_originalElement1;
        LinearElement m_element1;
        LinearElement m_element2;
        /// <summary>
        /// Defaults to MiddleCurveRadius (value 0) until FloatingParam is set. Enum values follow
        /// declaration order, so inserting a member renumbers the members after it.
        /// </summary>
        FloatingParameter m_floatingParameter;
        bool m_preserveGeometryFlag;
        /// <summary>
        /// Chooses which slot holds the S-curve link: the first slot when true, the second when
        /// false. The taper link goes in the other slot.
        /// </summary>
        bool m_isReverse;
        ErrorStatus m_errorStatus;
        #endregion

        #region Properties

        /// <summary>
        /// Get evaluation error status.
        /// </summary>
        /// <returns>Return ErrorStatus.</returns>
        public virtual ErrorStatus GetEvaluationError()
        {
            // Holds the status stored by the last SetError or ResetError call.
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
        /// Empty constructor for Straight Line Curve Line Transition Link From Any Element To Curve
        /// </summary>
        TLCLTLFromAnyToCurveConstructor ()
        {
        }
        /// <summary>
        /// Standard constructor for Straight Line Curve Line Transition Link From Any Element To Curve
        /// </summary>
        /// <param name="element1P">The first element</param>
        /// <param name="element2P">The second element</param>
        /// <param name="preserveGeometry">Reserve geomety flag</param>
        public TLCLTLFromAnyToCurveConstructor (CircularArc element1P, LinearElement element2P,
                                                [MarshalAs (UnmanagedType.U1)] bool preserveGeometry)
        {
            // The arguments are swapped so the arc always reaches Initialize second. The final
            // true marks that the caller listed the arc first.
            Initialize (element2P, element1P, preserveGeometry, true);
        }

        /// <summary>
        /// Standard constructor for Straight Line Curve Line Transition Link From Any Element To Curve
        /// </summary>
        /// <param name="element1P">The first element</param>
        /// <param name="element2P">The second element</param>
        /// <param name="preserveGeometry">Reserve geomety flag</param>
        public TLCLTLFromAnyToCurveConstructor (LinearElement element1P, CircularArc element2P, 
                                                [MarshalAs (UnmanagedType.U1)] bool preserveGeometry)
        {
            // The arc is already second, so the order is kept and the reverse flag is false.
            Initialize (element1P, element2P, preserveGeometry, false);
        }

        /// <summary>
        /// Get the solution from a start point.
        /// </summary>
        /// <returns>Always null.</returns>
        public virtual LinearElement GetStartPointSolution ([MarshalAs (UnmanagedType.U1)] bool loop, TransitionSector sector, Bentley.GeometryNET.DPoint3d startPoint)
        {
            return null;
        }

        /// <summary>
        /// The taper geometry of back end
        /// </summary>
        public virtual Taper BackTaper
        {
            get
            {
                return m_backTaper;
            }
            set
            {
                m_backTaper = value;
            }
        }

        /// <summary>
        /// The taper geometry of ahead end
        /// </summary>
        public Taper AheadTaper
        {
            get 
            { 
                return m_backTaper; 
            }
            set
            {
                m_backTaper = value;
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
                // When reversed, the back end is the S-curve side, so the link is kept as a
                // ComplexTransitionLink. A plain link becomes its back half, with an empty ahead
                // half.
                if (m_isReverse)
                {
                    var complexTransitionLink = value as ComplexTransitionLink;
                    if (null != complexTransitionLink)
                        m_firstTransitionLink = complexTransitionLink;
                    else
                        m_firstTransitionLink = new ComplexTransitionLink(value as TransitionLink, new TransitionLink());
                }
                else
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
                // When reversed, the ahead end is the taper side and is stored as given. Otherwise
                // it is the S-curve side and is wrapped as on the back end.
                if(m_isReverse)
                    m_secondTransitionLink = value;
                else
                {
                    var complexTransitionLink = value as ComplexTransitionLink;
                    if (null != complexTransitionLink)
                        m_secondTransitionLink = complexTransitionLink;
                    else
                        m_secondTransitionLink = new ComplexTransitionLink(value as TransitionLink, new TransitionLink());
                }            
            }
        }
        /// <summary>
        /// S curve transition geomety
        /// </summary>
        public ComplexTransitionLink SCurveTransitionLink
        {
            get
            {
                // Returns null if the S-curve slot does not hold a ComplexTransitionLink.
                if (m_isReverse)
                    return m_firstTransitionLink as ComplexTransitionLink;
                return m_secondTransitionLink as ComplexTransitionLink;
            }
        }
        /// <summary>
        /// The S curve transition geometry at back end
        /// </summary>
        public TransitionLink BackSCurveTransitionLink
        {
            get
            {
                // Requires SCurveTransitionLink to be non-null, otherwise this throws
                // NullReferenceException. The setter and the ahead S-curve property have the same
                // requirement.
                return SCurveTransitionLink.BackTransitionLink;
            }
            set
            {
                SCurveTransitionLink.BackTransitionLink = value;
            }
        }

        /// <summary>
        /// The S curve transition geometry at ahead end
        /// </summary>
        public TransitionLink AheadSCurveTransitionLink
        {
            get
            {
                return SCurveTransitionLink.AheadTransitionLink;
            }
            set
            {
                SCurveTransitionLink.AheadTransitionLink = value;
            }
        }

        /// <summary>
        /// The taper transition geometry
        /// </summary>
        public TransitionLink TaperTransitionLink
        {
            get
            {
                // The taper side is the slot opposite the S-curve side. Returns null if that slot
                // holds something that is not a TransitionLink.
                if (m_isReverse)
                    return m_secondTransitionLink as TransitionLink;
                return m_firstTransitionLink as TransitionLink;
            }
        }
        /// <summary>
        /// The S Curve transition ratio.
        /// </summary>
        public double SCurveTransitionRatio
        {
            set
            {
                // Writes straight into the S-curve link, so it needs the same non-null link as
                // BackSCurveTransitionLink. There is no getter.
                SCurveTransitionLink.SpiralRatio = value;
            }
        }
        /// <summary>
        /// The first element geometry
        /// </summary>
        public LinearElement BackElement
        {
            get
            {
                return m_element1;
            }
        }
        /// <summary>
        /// The second element geometry
        /// </summary>
        public LinearElement AheadElement
        {
            get
            {
                return m_element2;
            }
        }
        /// <summary>
        /// The float parameter
        /// </summary>
        public FloatingParameter FloatingParam
        {
            set 
            { 
                m_floatingParameter = value; 
            }
        }
        /// <summary>
        /// Set the preserve geometry flag.
        /// </summary>
        public virtual bool PreserveGeometry
        {
            [return: MarshalAs (UnmanagedType.U1)]
            get
            {
                return m_preserveGeometryFlag;
            }
            [param: MarshalAs (UnmanagedType.U1)]
            set
            {
                m_preserveGeometryFlag = value;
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
            // Suppressing finalization keeps a finalizer from running Dispose(false) and releasing
            // the native state a second time.
            GC.SuppressFinalize (this);
        }
        #endregion
    }
}
