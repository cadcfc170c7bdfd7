using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry.Constraints;

using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
    {
    /// <summary>
    /// TLCLTFromAnyToPointConstructor class natively represents the thru point constructor for two one-piece elements interconnected with transition link
    /// </summary>
    public partial class TLCLTFromAnyToPointConstructor : IDisposable
        {
        /// <summary>
        /// TLCLTFromAnyToPointConstructor native instance private pointer
        /// </summary>
        private IntPtr m_cstrc; /*!< Pointer to unmanaged class instance */

        /// <summary>
        /// The setters store the given reference as is, with no copy and no null check. Changes
        /// made later through that Taper object are seen here.
        /// </summary>
        private Taper m_backTaper;
        private Taper m_aheadTaper;

        /// <summary>
        /// Typed as TransitionLink, not BaseTransitionLink, so a ComplexTransitionLink cannot be
        /// assigned here. This differs from TLCLTFromAnyToAnyConstructor.
        /// </summary>
        private TransitionLink m_backTransitionLink;
        private TransitionLink m_aheadTransitionLink;

        /// <summary>
        /// Native pointer of class element
        /// </summary>
        private IntPtr m_nativePtr = IntPtr.Zero;

        /// <summary>
        /// Private constructor used internally by calculation methods
        /// </summary>
        private TLCLTFromAnyToPointConstructor()
            {

            }

        /// <summary>
        /// TLCLTFromAnyToPointConstructor class constructor
        /// </summary>
        /// <param name="element1P">The pointer to element one (element closest to desired point</param>
        /// <param name="endPoint">The thru end point</param>
        /// <param name="preserveGeometry">The preserve geometry flag</param>
        public TLCLTFromAnyToPointConstructor(LinearElement element1P, DPoint3d endPoint, bool preserveGeometry)
            {
            Initialize(element1P, endPoint, preserveGeometry);
            }

        /// <summary>
        /// TLCLTFromAnyToPointConstructor class constructor
        /// </summary>
        /// <param name="element1P">The pointer to element one (element closest to desired point</param>
        /// <param name="endPoint">The thru end point</param>
        public TLCLTFromAnyToPointConstructor(LinearElement element1P, DPoint3d endPoint)
            {
            // Same as passing preserveGeometry false.
            Initialize(element1P, endPoint, false);
            }

        /// <summary>
        /// Perform construction finalization
        /// </summary>
        private void FinalizeConstruction()
            {
            // Both Dispose branches end in ReleaseConstruction; the disposing path reaches it
            // through this method.
            ReleaseConstruction();
            }

        /// <summary>
        /// Calculates solution from the given thru point
        /// </summary>
        /// <param name="loop">If true it finds the search direction automatically (backwards first) to find the first valid solution</param>
        /// <param name="thruPoint">The point to connect</param>
        /// <param name="hand">The direction of the bending.</param>
        /// <returns>The solution element</returns>
        public LinearElement GetThroughPointSolution(bool loop, DPoint3d thruPoint, Hand hand)
            {
            // The sector is found from thruPoint and hand before solving. The overload then solves
            // in that sector, with loop passed through unchanged.
            TransitionSector sector = GetSector(false, thruPoint, hand);
            return GetThroughPointSolution(loop, sector, thruPoint);
            }

        /// <summary>
        /// Property to set or get back taper
        /// </summary>
        public Taper BackTaper
            {
            get { return m_backTaper; }
            set { m_backTaper = value; }
            }

        /// <summary>
        /// Property to set or get ahead taper
        /// </summary>
        public Taper AheadTaper
            {
            get { return m_aheadTaper; }
            set { m_aheadTaper = value; }
            }

        /// <summary>
        /// Property to set or get back transition link
        /// </summary>
        public TransitionLink BackTransitionLink
            {
            get { return m_backTransitionLink; }
            set { m_backTransitionLink = value; }
            }

        /// <summary>
        /// Property to set or get ahead transition link
        /// </summary>
        public TransitionLink AheadTransitionLink
            {
            get { return m_aheadTransitionLink; }
            set { m_aheadTransitionLink = value; }
            }

        /// <summary>
        /// Properly free unmanaged memory
        /// </summary>
        /// <param name="disposing">True when called from Dispose</param>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
            // Either value of disposing leads to ReleaseConstruction, so native release does not
            // depend on how Dispose was reached.
            if (disposing)
                {
                FinalizeConstruction();
                }
            else
                {
                ReleaseConstruction();
                }
            }

        /// <summary>
        /// Dispose method
        /// </summary>
        public void Dispose()
            {
            Dispose(true);
            // Tells the runtime not to call a finalizer for this object once Dispose has released
            // it.
            GC.SuppressFinalize(this);
            }

        /// <summary>
        ///  Manage a logger
        /// </summary>
        private class Logger
            {
            /// <summary>
            /// Shared by every instance of this constructor class.
            /// </summary>
            private static ILogger s_logger = null;    /*!< Static logger singleton */

            /// <summary>
            /// Get static logger instance
            /// </summary>
            public static ILogger Log
                {
                get
                    {
                    // Created on the first read of Log, then reused. The category name is fixed to
                    // this class.
                    if (s_logger == null)
                        s_logger = LoggerManager.CreateLogger("ComplexConstructions.TLCLTFromAnyToPointConstructor"); 
                    return s_logger;
                    }
                }
            }

        }
    }
