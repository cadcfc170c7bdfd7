using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Windows.Controls;

using Bentley.GeometryNET;
using Bentley.Cif.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry;
using System.Windows;
using Bentley.RalmeNo.Geometry.Constraints;

using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
    {
    /// <summary>
    /// Taper class definition and methods
    /// </summary>
    public class Taper : IDisposable
        {
        /// <summary>
        /// Zero means no native taper exists yet. The NativeElement getter creates a default native
        /// taper on first read.
        /// </summary>
        private IntPtr m_nativePtr;

        /// <summary>
        /// Taper constructor
        /// </summary>
        public unsafe Taper()
            {
            // Builds the default native taper at once instead of leaving it to the lazy getter.
            IntPtr tmp = IntPtr.Zero;
            m_nativePtr = tmp;
            NativeElement = BcTaper.ConstructTaper();
            GC.KeepAlive(this);
            }

        /// <summary>
        /// Taper constructor initialized by given values
        /// </summary>
        /// <param name="offset">Back offset relative to the base element</param>
        /// <param name="length">Length of tapered element</param>
        /// <param name="angle">The angle of conjunction</param>
        public unsafe Taper(double offset, double length, double angle)
            {
            IntPtr tmp = IntPtr.Zero;
            m_nativePtr = tmp;
            // Offset, length and angle go to the native taper as given; no range check is made on
            // this side.
            NativeElement = BcTaper.ConstructTaper(offset, length, angle);
            GC.KeepAlive(this);
            }

        /// <summary>
        /// Taper Destructor
        /// </summary>
        private unsafe void FinalizeTaper() { if (m_nativePtr != IntPtr.Zero) { BcTaper.DestroyTaper((BcTaper*)m_nativePtr.ToPointer()); m_nativePtr = IntPtr.Zero; } GC.KeepAlive(this); }

        /// <summary>
        /// Back offset relative to the base element
        /// </summary>
        public double Offset { get { unsafe { double ret = NativeElement->GetOffset(); GC.KeepAlive(this); return ret; } } set { unsafe { NativeElement->SetOffset(value); GC.KeepAlive(this); } } }

        /// <summary>
        /// Length of tapered element
        /// </summary>
        public double Length { get { unsafe { double ret = NativeElement->GetLength(); GC.KeepAlive(this); return ret; } } set { unsafe { NativeElement->SetLength(value); GC.KeepAlive(this); } } }

        /// <summary>
        /// The angle of conjunction
        /// </summary>
        public double Angle { get { unsafe { double ret = NativeElement->GetAngle(); GC.KeepAlive(this); return ret; } } set { unsafe { NativeElement->SetAngle(value); GC.KeepAlive(this); } } }

        /// <summary>
        /// True if the end's offset is relative to the base element
        /// </summary>
        public bool EndOffsetRelativeToBaseElement { get { unsafe { bool ret = NativeElement->EndOffsetIsRelative(); GC.KeepAlive(this); return ret; } } set { unsafe { NativeElement->SetEndOffSetRelativeToBaseElement(value); GC.KeepAlive(this); } } }

        /// <summary>
        /// Percentage of angle that is affecting the AD-AI limit (where AD is the distance of perpendicular from linear element start 
        /// to the end of taper at the base element direction, and AI is the intersection point of the two lines - base element line and taper line).
        /// </summary>
        public double AngleRatio { set { unsafe { NativeElement->SetAngleRatio(value); GC.KeepAlive(this); } } }

        /// <summary>
        /// Tapet is defined: at least the length is positive value.
        /// </summary>
        public bool IsDefined { get { unsafe { bool ret = NativeElement->IsDefined(); GC.KeepAlive(this); return ret; } } }

        /// <summary>
        /// Reading this on a zero pointer first allocates a default native taper. Any property get
        /// or set on a taper with no native object therefore creates one. The setter stores the
        /// pointer it is given without reading the old one.
        /// </summary>
        internal unsafe BcTaper* NativeElement { get {unsafe{if (m_nativePtr == IntPtr.Zero) { IntPtr tmp = new IntPtr(BcTaper.ConstructTaper()); m_nativePtr = tmp; }GC.KeepAlive(this); return (BcTaper*)m_nativePtr.ToPointer();}} set { unsafe { IntPtr tmp = new IntPtr(value); m_nativePtr = tmp; } } }

        /// <summary>
        /// Release instance
        /// </summary>
        /// <param name="disposing">True when called from Dispose</param>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
            // The native taper is destroyed only when disposing is true; with false, nothing is
            // freed here.
            if (disposing)
                {
                FinalizeTaper();
                }
            }

        /// <summary>
        /// Dispose object
        /// </summary>
        public void Dispose()
            {
            // Destroys the native taper, then stops the runtime from calling a finalizer.
            Dispose(true);
            GC.SuppressFinalize(this);
            }

        }
    }
