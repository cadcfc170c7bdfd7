/*
 * Holds a pointer to a native velocity format settings object, reads and writes the int at its
 * start as VelocityFormat, and sends each Dispose path into Cleanup. Because the pointer is
 * dereferenced without checks, it must refer to a live native object while the property is used.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using Bentley.Cif;
using Bentley.Cif.Formatting;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    public partial class VelocityFormatSettings : IDisposable
    {
        private unsafe Bentley.Cif.Formatting.VelocityFormatSettings* m_velocityFormatSettingP;

        private void DisposeManaged()
        {
            Cleanup();
        }

        internal unsafe Bentley.Cif.Formatting.VelocityFormatSettings* GetNativeP()
        {
            return m_velocityFormatSettingP;
        }

        public unsafe int VelocityFormat
        {
            get { return *(int*)m_velocityFormatSettingP; }
            set { *(int*)m_velocityFormatSettingP = value; }
        }

        [HandleProcessCorruptedStateExceptionsAttribute]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                DisposeManaged();
            }
            else
            {
                Cleanup();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            // Runs after Dispose(true) so that any finalizer defined for the class does not run
            // Cleanup a second time.
            System.GC.SuppressFinalize(this);
        }
    };
}
