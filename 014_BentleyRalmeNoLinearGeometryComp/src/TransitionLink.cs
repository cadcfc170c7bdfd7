using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

using Bentley.GeometryNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.Cif.LinearGeometry;
using System.Windows.Controls;

using Bentley.ECSystem.Logging;
using Bentley.Logging;
using System.Windows;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
    {
    /// <summary>
    /// TransitionLink class natively represents a desired transition link, ready to construct one piece alignment.
    /// </summary>
    public sealed partial class TransitionLink : BaseTransitionLink, IDisposable
        {
        /// <summary>
        /// Spiral natively type
        /// </summary>
        public override TransitionLinkType Type { get { unsafe { var type = (TransitionLinkType)GetBcTransitionLink()->GetLinkType(); GC.KeepAlive(this); return type; } } set { unsafe { GetBcTransitionLink()->SetType((BcTransitionLinkType)value); GC.KeepAlive(this); } } }

        /// <summary>
        /// Spiral natively type
        /// </summary>
        public override void SetType(TransitionLinkType trType) { unsafe { GetBcTransitionLink()->SetType((BcTransitionLinkType)trType); GC.KeepAlive(this); } }

        /// <summary>
        /// Spiral native transition value
        /// </summary>
        public double Value { get { unsafe { double ret = Module1.GetTransitionLinkValue(GetBcTransitionLink()); GC.KeepAlive(this); return ret; } } set { unsafe { GetBcTransitionLink()->SetValue(value); GC.KeepAlive(this); } } }

        /// <summary>
        /// Spiral natively radius
        /// </summary>
        public double Radius { get { unsafe { double ret = Module1.GetTransitionLinkRadius(GetBcTransitionLink()); GC.KeepAlive(this); return ret; } } set { unsafe { GetBcTransitionLink()->SetRadius(value); m_radiusDefined = true; GC.KeepAlive(this); } } }

        /// <summary>
        /// Spiral natively radius defined flag
        /// </summary>
        public bool RadiusDefined { get { return m_radiusDefined; } }

        /// <summary>
        /// Spiral Is Complex flag
        /// </summary>
        public override bool IsComplex { get { return false; } }

        /// <summary>
        /// Calculate the spiral bearing difference between target and back radii
        /// </summary>
        /// <param name="backRadius">Radius at spiral start point</param>
        /// <param name="targetRadius">Radius at spiral end point</param>
        /// <returns>The spiral parameter</returns>
        public double GetSpiralParameter(double backRadius, double targetRadius) { unsafe { double ret = GetBcTransitionLink()->GetSpiralParameter(backRadius, targetRadius); GC.KeepAlive(this); return ret; } }

        /// <summary>
        /// Calculate the spiral length between backward and target radii
        /// </summary>
        /// <param name="backRadius">Radius at spiral start point</param>
        /// <param name="targetRadius">Radius at spiral end point</param>
        /// <returns>The spiral length</returns>
        public double GetSpiralDeltaR(double backRadius, double targetRadius) { unsafe { double ret = GetBcTransitionLink()->GetSpiralDeltaR(backRadius, targetRadius); GC.KeepAlive(this); return ret; } }

        /// <summary>
        /// Calculate the spiral's "RL" factor between target and back radii
        /// </summary>
        /// <param name="backRadius">Radius at spiral start point</param>
        /// <param name="targetRadius">Radius at spiral end point</param>
        /// <returns>The spiral RL factor</returns>
        public double GetSpiralRL(double backRadius, double targetRadius) { unsafe { double ret = GetBcTransitionLink()->GetSpiralRL(backRadius, targetRadius); GC.KeepAlive(this); return ret; } }

        /// <summary>
        /// Calculate the spiral deflection angle
        /// </summary>
        /// <param name="targetRadius">Radius at spiral end point</param>
        /// <returns>The spiral deflection angle</returns>
        public double GetSpiralDeflection(double targetRadius) { unsafe { double ret = GetBcTransitionLink()->GetSpiralDeflection(targetRadius); GC.KeepAlive(this); return ret; } }

        /// <summary>
        /// Calculate the spiral deflection angle
        /// </summary>
        /// <param name="backRadius">Radius at spiral start point</param>
        /// <param name="targetRadius">Radius at spiral end point</param>
        /// <returns>The spiral deflection angle</returns>
        public double GetSpiralDeflection(double backRadius, double targetRadius) { unsafe { double ret = GetBcTransitionLink()->GetSpiralDeflection(backRadius, targetRadius); GC.KeepAlive(this); return ret; } }

        /// <summary>
        /// Calculate the spiral's circular arc length
        /// </summary>
        /// <param name="radiusForDeltaR">Radius used for calculate delta R (optional)</param>
        /// <returns>The spiral circular arc length</returns>
        public double GetCurveLength(double radiusForDeltaR) { unsafe { double ret = GetBcTransitionLink()->GetCurveLength(radiusForDeltaR); GC.KeepAlive(this); return ret; } }

        /// <summary>
        /// Calculate the spiral's circular arc length
        /// </summary>
        /// <returns>The spiral circular arc length</returns>
        public double GetCurveLength() { unsafe { double ret = GetBcTransitionLink()->GetCurveLength(); GC.KeepAlive(this); return ret; } }

        /// <summary>
        /// Calculate the spiral's circular arc sweep angle
        /// </summary>
        /// <param name="radiusForDeltaR">Radius used for calculate delta R (optional)</param>
        /// <returns>The spiral circular arc sweep angle</returns>
        public double GetCurveSweepAngle(double radiusForDeltaR) { unsafe { double ret = GetBcTransitionLink()->GetCurveSweepAngle(radiusForDeltaR); GC.KeepAlive(this); return ret; } }

        /// <summary>
        /// Calculate the spiral's circular arc sweep angle
        /// </summary>
        /// <returns>The spiral circular arc sweep angle</returns>
        public double GetCurveSweepAngle() { unsafe { double ret = GetBcTransitionLink()->GetCurveSweepAngle(); GC.KeepAlive(this); return ret; } }

        /// <summary>
        /// Define the spiral type
        /// </summary>
        /// <param name="spiralType">The reference of the spiral type [Enum SpiralType]</param>
        public void SetSpiralType(SpiralType spiralType) { unsafe { GetBcTransitionLink()->SetSpiralType((BcSpiralType)spiralType); GC.KeepAlive(this); } }

        /// <summary>
        /// Define the spiral type
        /// </summary>
        /// <param name="spiralType">The reference of the spiral type [Enum SpiralType]</param>
        public void SetSpiralType(BcSpiralType spiralType) { unsafe { GetBcTransitionLink()->SetSpiralType(spiralType); GC.KeepAlive(this); } }

        /// <summary>
        /// The Type setter, SetType and SetSpiralType in this file write straight to the native
        /// link through GetBcTransitionLink and do not assign these fields.
        /// </summary>
        private TransitionLinkType m_type;
        /// <summary>
        /// Set to true by the Radius setter whatever the value, zero included, and read back by
        /// RadiusDefined. It starts false, so a link whose radius was never assigned reports false.
        /// </summary>
        private Boolean m_radiusDefined;
        private BcSpiralType m_spiralType;


        /// <summary>
        /// A reference-counted native link. It is handed back through ReleaseMarshaller.FreeRef
        /// rather than deleted directly.
        /// </summary>
        unsafe private IBcTransitionLink* m_nativeElm;
        /// <summary>
        /// Marshaller that owns the release of m_nativeElm. Without it, release_m_nativeElm frees
        /// nothing.
        /// </summary>
        private unsafe ReleaseMarshaller* m_marshaller;
        /// <summary>
        /// Releases only when both pointers are non-null, and clears the field in every case, so a
        /// repeated call never frees the same reference twice. GC.KeepAlive keeps this object from
        /// being collected while the native release is still using its pointer.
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
            // held in m_nativeElm is released.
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
            // Takes the disposing true path, then stops the runtime from calling a finalizer.
            Dispose(true);
            GC.SuppressFinalize(this);
            }

        }
    }
