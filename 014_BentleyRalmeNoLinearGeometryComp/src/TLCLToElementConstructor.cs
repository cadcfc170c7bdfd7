using System;
using System.Runtime.InteropServices;
using System.Windows;
using Bentley.ECSystem;
using Bentley.Logging;
using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    /// <summary>
    /// Straight Line Curve Line Transition From Any Element To Curve construtor
    /// </summary>
    public partial class TLCLToElementConstructor : IDisposable
    {
        /// <summary>
        /// Logging class
        /// </summary>
        public class Logger
        {
            private static ILogger s_logger = null;

            /// <summary>
            /// Logger for the 'ComplexConstructions.TLCLToElementConstructor'
            /// namespace.
            /// </summary>
            public static ILogger Log
            {
                get
                {
                    if (null == s_logger)
                        s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger ("ComplexConstructions.TLCLToElementConstructor");

                    return s_logger;
                }
            }
        };

        /// <summary>
        /// Owned native handle of 8 bytes, released and freed in FinalizeNative.
        /// </summary>
        unsafe NativeHandle8C* m_ptr;

        /// <summary>
        /// Destructor
        /// </summary>
        void FinalizeHelper ()
        {
            FinalizeNative ();
        }

        /// <summary>
        /// Native destructor
        /// </summary>
        unsafe void FinalizeNative ()
        {
            NativeHandle8C* ptr = m_ptr;
            if (ptr != null)
            {
                // The handle is passed to the release call, so the release must come before the
                // delete frees the handle.
                Module1.ReleaseComplexOrBasicConstructionWrapper(ptr);
                Module1.delete(ptr, 8uL);
                m_ptr = null;
            }
            // Keeps this object reachable until the native calls return, so finalization cannot
            // overlap them.
            GC.KeepAlive (this);
        }

        /// <summary>
        /// The back end transition link
        /// </summary>
        TransitionLink m_backTransitionLink;
        /// <summary>
        /// Ahead end transition link
        /// </summary>
        TransitionLink m_aheadTransitionLink;
        /// <summary>
        /// Back end taper
        /// </summary>
        Taper m_backTaper;

        /// <summary>
        /// The tangent length at tangent end
        /// </summary>
        public unsafe double TangentLength
        {
            set
            {
                // The value goes straight to the native constructor and is not kept in a managed
                // field, so there is no getter. The setters below follow the same pattern.
                Module1.BcSstsSetTg(Module1.GetComplexConstructorPtr(m_ptr), value);
                GC.KeepAlive (this);
            }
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
                // The as cast stores null for any value that is not a TransitionLink.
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
                m_aheadTransitionLink = value as TransitionLink;
            }
        }
        /// <summary>
        /// The taper geometry at back end
        /// </summary>
        public Taper BackTaper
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
        /// Arc length for back arc
        /// </summary>
        public unsafe double ArcLength
        {
            set
            {
                Module1.BcSstsSetCurveLength(Module1.GetComplexConstructorPtr(m_ptr), value);
                GC.KeepAlive (this);
            }
        }
        /// <summary>
        /// Arc end direction
        /// </summary>
        public unsafe double ArcEndDirection
        {
            set
            {
                // Unlike the sibling setters, this one treats the native constructor as a
                // ComplexConstructionFromElementToPoint.
                Module1.BcStseSetEndDir((ComplexConstructionFromElementToPoint*)Module1.GetComplexConstructorPtr(m_ptr), value);
                GC.KeepAlive (this);
            }
        }
        /// <summary>
        /// Arc sweep
        /// </summary>
        public unsafe double ArcSweep
        {
            set
            {
                Module1.BcSstsSetSweep(Module1.GetComplexConstructorPtr(m_ptr), value);
                GC.KeepAlive (this);
            }
        }
        /// <summary>
        /// Offset parameter.
        /// </summary>
        public unsafe double OffsetToElement
        {
            set
            {
                Module1.BcSetOffset((IBcComplexConstruction*)Module1.GetComplexConstructorPtr(m_ptr), value);
                GC.KeepAlive (this);
            }
        }
        /// <summary>
        /// If go forward to locate second element.
        /// </summary>
        public unsafe bool Forward
        {
            [param: MarshalAs (UnmanagedType.U1)]
            set
            {
                Module1.BcSstsSetForward(Module1.GetComplexConstructorPtr(m_ptr), value);
                GC.KeepAlive (this);
            }
        }
        
        /// <summary>
        /// Converts managed ArcConstructionType to native enum BcCurveConstructionFromAnyToPoint_BcCurveConstructionMethod
        /// </summary>
        /// <param name="constructionType">Managed arc construction method</param>
        /// <returns>Return the native counterpart BcCurveConstructionFromAnyToPoint_BcCurveConstructionMethod</returns>
        static BcCurveConstructionFromAnyToPoint.BcCurveConstructionMethod ToBcCurveConstructionMethod(ArcConstructionType constructionType)
        {
            // Converts by numeric value, so each ArcConstructionType member must share its number
            // with the native method. For example, managed value 2 becomes native value 2.
            return (BcCurveConstructionFromAnyToPoint.BcCurveConstructionMethod)((int)constructionType);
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

        /// <summary>
        /// Dispose
        /// </summary>
        public void Dispose ()
        {
            Dispose (true);
            // Suppressing finalization keeps a finalizer from releasing the handle a second time.
            GC.SuppressFinalize (this);
        }
    }
}
