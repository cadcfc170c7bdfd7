/*
 * Curvature wraps a native BcCurvature pointer. Its value, signed radius and bend direction are
 * each read by a native call on that pointer, followed by GC.KeepAlive so the wrapper outlives the
 * call. Straight wraps the pointer returned by a native call on each read. Disposal deletes the
 * native object and clears the pointer.
 */
using System;

using System.Diagnostics;

using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;

using CompilerServices = System.Runtime.CompilerServices;
using ExceptionServices = System.Runtime.ExceptionServices;
using InteropServices = System.Runtime.InteropServices;

namespace Bentley.RalmeNo.LinearGeometry
    {
    [DebuggerDisplay ("{Value}")]
    public unsafe partial class Curvature
        {
        private BcCurvature* m_native;

        private void NativeDispose ()
            {
            Module1.delete (m_native, 24);
            // Clearing the field after delete leaves no pointer to freed memory in the object.
            m_native = null;

            GC.KeepAlive (this);
            }

        private void Release ()
            {
            NativeDispose ();
            }

        internal static Curvature Straight
            {
            get
                {
                // Each read constructs a separate Curvature object.
                return new Curvature (Module1.ni ());
                }

            }

        public double Value
            {
            get
                {
                double returnValue = Module1.nh (m_native);

                GC.KeepAlive (this);

                return returnValue;
                }

            }

        public double SignedRadius
            {
            get
                {
                double returnValue = Module1.ng (m_native);

                GC.KeepAlive (this);

                return returnValue;
                }

            }
        
        public CurvatureBend Bend
            {
            get
                {
                BcCurvature.Bend returnValue = Module1.nf (m_native);

                GC.KeepAlive (this);

                // The cast maps the native enum to CurvatureBend by underlying value, so both
                // enums must keep matching numbers.
                return (CurvatureBend)returnValue;
                }

            }

        public static implicit operator double (Curvature val)
            {
            // Converting a null Curvature throws NullReferenceException, because Value is read on
            // the reference.
            return val.Value;
            }

        }

    public unsafe partial class Curvature : IDisposable
        {
        [ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose ([InteropServices.MarshalAs (InteropServices.UnmanagedType.U1)] bool disposing)
            {
            // Both branches free the native object the same way.
            if (disposing)
                {
                NativeDispose ();
                }
            else
                {
                NativeDispose ();
                }

            }

        /// <summary>Release the native resources associated with this object.</summary>
        public void Dispose ()
            {
            Dispose (true);
            GC.SuppressFinalize (this);
            }

        }
    }
