/*
 * Wraps a raw pointer to a native acceleration format settings object and exposes the integer at
 * its start as AccelerationFormat. Disposal ends in the same Cleanup call whether disposing is
 * true or false. The property dereferences the pointer directly, so it must point to a live native
 * object whenever it is read or written.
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
    public partial class AccelerationFormatSettings : IDisposable
    {
        private unsafe Bentley.Cif.Formatting.AccelerationFormatSettings* m_AccelerationFormatSettingP;

        private void DisposeManaged()
        {
            Cleanup();
        }

        internal unsafe Bentley.Cif.Formatting.AccelerationFormatSettings* GetNativeP()
        {
            return m_AccelerationFormatSettingP;
        }

        public unsafe int AccelerationFormat
        {
            // Treats the first four bytes of the native object as an int, with no null check.
            get { return *(int*)m_AccelerationFormatSettingP; }
            set { *(int*)m_AccelerationFormatSettingP = value; }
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
            System.GC.SuppressFinalize(this);
        }
    };
}
