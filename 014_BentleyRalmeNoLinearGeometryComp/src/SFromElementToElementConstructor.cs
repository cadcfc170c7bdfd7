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
    /// Spiral From Element To Element Constructor
    /// </summary>
    public partial class SFromElementToElementConstructor : IDisposable
    {
        /// <summary>
        /// Logging class
        /// </summary>
        public class Logger
        {
            private static ILogger s_logger = null;

            /// <summary>
            /// Logger for the 'ComplexConstructions.SFromElementToElementConstructor'
            /// namespace.
            /// </summary>
            public static ILogger Log
            {
                get
                {
                    // Created on first read of Log and reused by every later call.
                    if (null == s_logger)
                        s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger ("ComplexConstructions.SFromElementToElementConstructor");

                    return s_logger;
                }
            }
        };

        IntPtr m_nativePtr = System.IntPtr.Zero;

        /// <summary>
        /// Empty constructor for Spiral From Element To Element
        /// </summary>
        SFromElementToElementConstructor ()
        {
        }

        /// <summary>
        /// Native destructor
        /// </summary>
        void FinalizeHelper ()
        {
            FinalizeNative ();
        }

        /// <summary>
        /// Set native command parameters base on the element stored in this managed element.
        /// </summary>
        /// <param name="formAnyToAny">The native pointer.</param>
        unsafe void InitNativeElement (BcSpiralFromAnyToAny* formAnyToAny)
        {
        }

        /// <summary>
        /// Dispose
        /// </summary>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs (UnmanagedType.U1)] bool disposing)
        {
            // Both branches release native state through FinalizeNative. The disposing branch goes
            // through FinalizeHelper.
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
            // Suppressing finalization keeps a finalizer from running Dispose(false) after the
            // explicit release.
            GC.SuppressFinalize (this);
        }
    }
}
