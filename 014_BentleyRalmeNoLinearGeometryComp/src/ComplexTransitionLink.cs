using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.Cif.LinearGeometry;
using Bentley.RalmeNo.Geometry.Constraints;

using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
    {

    /// <summary>
    /// ComplexTransitionLink class natively represents a compound transition link made of back and ahead transitions, ready to construct one piece alignment.
    /// </summary>
    public sealed partial class ComplexTransitionLink : BaseTransitionLink, IDisposable
        {
        /// <summary>
        /// Type returns the back transition's type unless it is None, and only then the ahead
        /// one's; SetType writes only the back transition. Example: back None, ahead set → Type
        /// gives the ahead type and IsDefined is true; both None → IsDefined is false.
        /// </summary>
        private TransitionLink m_backTransition;
        private TransitionLink m_aheadTransition;
        /// <summary>
        /// Intermediate circular element between the back and ahead transitions. Its length and
        /// radius both start at 0 until set.
        /// </summary>
        private double m_intermediateElementLength;
        private double m_intermediateElementRadius;
        /// <summary>
        /// Starts false; the IsReverse setter is the only place in this file that changes it.
        /// </summary>
        private Boolean m_isReverse = false;
        /// <summary>
        /// Starts at 0 until assigned.
        /// </summary>
        private double m_spiralRatio;

        /// <summary>
        /// Back transition link
        /// </summary>
        public TransitionLink BackTransitionLink { get { return m_backTransition; } set { m_backTransition = value; } }

        /// <summary>
        /// Ahead transition link
        /// </summary>
        public TransitionLink AheadTransitionLink { get { return m_aheadTransition; } set { m_aheadTransition = value; } }

        /// <summary>
        /// Spiral native transition type
        /// </summary>
        public override TransitionLinkType Type { get { if (m_backTransition.Type != TransitionLinkType.None) return m_backTransition.Type; return m_aheadTransition.Type; } }

        /// <summary>
        /// Spiral native transition type
        /// </summary>
        public override void SetType(TransitionLinkType trType) { m_backTransition.SetType(trType); }

        /// <summary>
        /// Spiral definition parameters
        /// </summary>
        public override bool IsDefined { get { return (Type == TransitionLinkType.None) ? false : true; } }

        /// <summary>
        /// Spiral definition parameters
        /// </summary>
        public double IntermediateElementLength { get { return m_intermediateElementLength; } set { m_intermediateElementLength = value; } }

        /// <summary>
        /// Spiral definition parameters
        /// </summary>
        public double IntermediateElementRadius { get { return m_intermediateElementRadius; } set { m_intermediateElementRadius = value; } }

        /// <summary>
        /// Spiral native spiral ratio
        /// </summary>
        public double SpiralRatio { get { return m_spiralRatio; } set { m_spiralRatio = value; } }

        /// <summary>
        ///  Spiral native Is Complex flag
        /// </summary>
        public override bool IsComplex { get { return true; } }

        /// <summary>
        ///  Spiral native Reverse flag
        /// </summary>
        public override bool IsReverse { get { return m_isReverse; } set { m_isReverse = value; } }

        /// <summary>
        /// A reference-counted native link, released through the marshaller, not deleted directly.
        /// </summary>
        unsafe private IBcTransitionLink* m_nativeElm;
        private unsafe ReleaseMarshaller* m_marshaller;

        /// <summary>
        /// Clears the field in every case, so a second call does nothing. GC.KeepAlive holds this
        /// object until the release has finished.
        /// </summary>
        private unsafe void release_m_nativeElm() { IBcTransitionLink* par = m_nativeElm; if (par != null && m_marshaller != null) ReleaseMarshaller.FreeRef(m_marshaller, (IRefCounted*)par); m_nativeElm = null; GC.KeepAlive(this); }

        /// <summary>
        /// Properly free unmanaged memory
        /// </summary>
        /// <param name="disposing">True when called from Dispose</param>
        [HandleProcessCorruptedStateExceptions]
        protected void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
            // With disposing true, the full native disposal runs. With false, only the reference
            // in m_nativeElm is released.
            if (disposing)
                {
                DisposeNativeElement();
                }
            else
                {
                release_m_nativeElm();
                }
            }

        /// <summary>
        /// Dispose method
        /// </summary>
        public void Dispose()
            {
            // Stops the runtime from calling a finalizer once the native parts are released.
            Dispose(true);
            GC.SuppressFinalize(this);
            }

        }
    }
