using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.IO;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.Cif.LinearGeometry;

using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
    {
    /// <summary>
    /// TLCLTFromAnyToAnyConstructor class natively represents constructor of one-piece alignment between two given Linear (curve) element ending at 2 independent transition links.
    /// This constructor provides the possibility to freely vary the back/ahead transition link parameters and fix all other element's parameters.
    /// This basic construction can be used as a fillet between two lines (arbitrary lines, including parallel and concurrent ones), 
    /// or a curve and another element (that can also be a curve, if required by at least one transition defined as compound). 
    /// It can also be used to join two items that cannot be connected by the circular arc (with fixed entry and exit point directions), 
    /// e.g., two parallel lines are defined (offset one from another one), or when back direction is same as ahead direction. 
    /// If needed, the constructed TL spiral can be separated by configuring intermediate element parameters. Each transition link can be compound, and in this case, each of them 
    /// will include 3 spirals: one for entry transition and 2 for exit transition, separated by intermediate circular curve. The preserve geometry flag is ignored.
    /// </summary>
    public partial class TLCLTFromAnyToAnyConstructor : IFilletConstructor, IDisposable
        {
        /// <summary>
        /// Parameters of floating elements (i.e. definition parameters that can be freely varied in the parameter space)
        /// </summary>
        public enum FloatingConstructionParameter
            {
            /// <summary>
            /// Exactly one of these floats at a time. The setter below keeps a single value, so
            /// choosing a new parameter replaces the previous choice.
            /// </summary>
            MiddleCurveRadius = 0,      /*!< The radius of intermediate curve (affects the shape of included angle between back and ahead curve directions) */
            BackTransitionLength = 1,   /*!< The length of back transition (affects the back transition total path length) */
            AheadTransitionLength = 2,  /*!< The length of ahead transition (affects the ahead transition total path length) */
            /// <summary>
            /// Varies one length shared by both transitions, where values 1 and 2 vary only their
            /// own side.
            /// </summary>
            BothTransitionLength = 3,   /*!< The common length of both transitions (affects the each transition total path length) */
            }

        /// <summary>
        /// The setters store the given reference as is, with no copy and no null check. Later
        /// changes to that Taper object are therefore seen by this constructor.
        /// </summary>
        private Taper m_backTaper; 
        private Taper m_aheadTaper;

        /// <summary>
        /// Typed as BaseTransitionLink, so either a TransitionLink or a ComplexTransitionLink can
        /// be assigned to either side.
        /// </summary>
        private BaseTransitionLink m_backTransitionLink;
        private BaseTransitionLink m_aheadTransitionLink;

        /// <summary>
        /// Until FloatingParameter is assigned, this holds the enum default 0, which is
        /// MiddleCurveRadius.
        /// </summary>
        private FloatingConstructionParameter m_floatingElement;
        private Boolean m_parallelCaseFlag = false;
        /// <summary>
        /// Holding the delegate in a field keeps it reachable for as long as this object lives. If
        /// it is handed to native code, this reference stops the garbage collector from reclaiming
        /// it while still in use.
        /// </summary>
        private CheckStopCallBackP m_checkStopCallBackP;

        /// <summary>
        /// Native pointer of class element
        /// </summary>
        internal unsafe BcTLCLTFromAnyToAny* NativeElement { get { unsafe { return ((BcTLCLTFromAnyToAny*)m_nativePtr.ToPointer()); } } set { m_nativePtr = new IntPtr(value); } }

        /// <summary>
        /// NativeElement reads and writes m_nativePtr, not this field.
        /// </summary>
        private unsafe BcTLCLTFromAnyToAny* m_nativeEl;
        /// <summary>
        /// Created in the private constructor, which both public constructors chain to. It
        /// therefore exists before Initialize runs and before any cleanup after a failed
        /// Initialize.
        /// </summary>
        private unsafe ReleaseMarshaller* m_marshaller;
        /// <summary>
        /// Backing store of NativeElement. While it is zero, NativeElement returns a null pointer.
        /// </summary>
        private IntPtr m_nativePtr = IntPtr.Zero;

        /// <summary>
        /// GC.KeepAlive keeps this object reachable until the native Create call has returned.
        /// </summary>
        private TLCLTFromAnyToAnyConstructor() { unsafe { m_marshaller = ReleaseMarshaller.Create(); GC.KeepAlive(this); } }


        /// <summary>
        /// TLCLTFromAnyToAnyConstructor class constructor
        /// </summary>
        /// <param name="backElementP">Reference to back hand linear element</param>
        /// <param name="aheadElementP">Reference to ahead linear element</param>
        /// <param name="preserveGeometry">preserve geometry flag</param>
        public TLCLTFromAnyToAnyConstructor(LinearElement backElementP, LinearElement aheadElementP, bool preserveGeometry) : this()
            {
            // The flag lets the finally block tell success from failure without catching. If
            // Initialize throws, whatever it built is disposed and the exception still propagates
            // to the caller.
            bool initialized = false;
            try
                {
                Initialize(backElementP, aheadElementP, preserveGeometry);
                initialized = true;
                }
            finally
                {
                // The cast reaches the public Dispose, so Dispose(true) and GC.SuppressFinalize
                // both run on this failure path.
                if (initialized == false) ((IDisposable)this).Dispose();
                }
            }

        /// <summary>
        /// TLCLTFromAnyToAnyConstructor class constructor
        /// </summary>
        /// <param name="backElementP">Reference to back hand linear element</param>
        /// <param name="aheadElementP">Reference to ahead linear element</param>
        public TLCLTFromAnyToAnyConstructor(LinearElement backElementP, LinearElement aheadElementP) : this()
            {
            bool initialized = false;
            try
                {
                // Same as the three-argument form with preserveGeometry false.
                Initialize(backElementP, aheadElementP, false);
                initialized = true;
                }
            finally
                {
                if (initialized == false) ((IDisposable)this).Dispose();
                }
            }

        /// <summary>
        /// Perform construction finalization
        /// </summary>
        private void FinalizeConstruction()
            {
            }

        /// <summary>
        /// Calculate the near point sector relative to backward element
        /// </summary>
        /// <returns>The near point sector</returns>
        public TransitionSector GetNearPointSector()
            {
            // The sector reflects NearPoint as it is at the time of the call. Set NearPoint first
            // to get the sector for another point.
            DPoint3d point = NearPoint;
            return GetNearPointSector(false, point);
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
        public virtual BaseTransitionLink BackTransitionLink
            {
            get { return m_backTransitionLink; }
            set { m_backTransitionLink = value; }
            }

        /// <summary>
        /// Property to set or get ahead transition link
        /// </summary>
        public virtual BaseTransitionLink AheadTransitionLink 
            {
            get { return m_aheadTransitionLink; }
            set { m_aheadTransitionLink = value; }
            }

        /// <summary>
        /// Floating construction parameter
        /// </summary>
        public FloatingConstructionParameter FloatingParameter { set { m_floatingElement = value; } }

        /// <summary>
        /// C# delegate wrapping callback method to check the action stop flag
        /// </summary>
        /// <returns>True if the action should stop</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public delegate bool CheckStopCallBackP();
        /// <summary>
        /// Set the check stop flag callback
        /// </summary>
        /// <param name="checkStopCallBackP">Check stop callback method</param>
        public void SetCheckStopHandler(CheckStopCallBackP checkStopCallBackP)
            {
            m_checkStopCallBackP = checkStopCallBackP;
            }

        /// <summary>
        /// Properly free unmanaged memory
        /// </summary>
        /// <param name="disposing">True when called from Dispose</param>
        [HandleProcessCorruptedStateExceptions]
        protected unsafe virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
            // disposing is true only when called from Dispose(); that path frees the native
            // element. The false branch runs FinalizeConstruction, whose body in this file is
            // empty.
            if (disposing)
                {
                DisposeNativeElement();
                }
            else
                {
                FinalizeConstruction();
                }
            }

        /// <summary>
        /// Dispose method
        /// </summary>
        public void Dispose()
            {
            Dispose(true);
            // Runs after cleanup, so the runtime does not call a finalizer for this object and the
            // same release is not repeated.
            GC.SuppressFinalize(this);
            }

        /// <summary>
        /// Manage a logger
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
                        s_logger = LoggerManager.CreateLogger("ComplexConstructions.TLCLTFromAnyToAnyConstructor"); 
                    return s_logger;
                    }
                }
            }
        }
    }
