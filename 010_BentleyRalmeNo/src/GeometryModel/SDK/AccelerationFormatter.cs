/*
 * Wraps a native AccelerationFormatter pointer in a disposable object: the constructor gets the
 * pointer from Module1.@new and asv, and every Dispose path calls cqu.
 */
using Bentley.Cif.GeometryModel.SDK;
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    public partial class AccelerationFormatter : IDisposable
    {
        private unsafe Bentley.Cif.GeometryModel.SDK.AccelerationFormatter* m_nativeP;

        public unsafe AccelerationFormatter()
        {
            Bentley.Cif.GeometryModel.SDK.AccelerationFormatter* nativeP = (Bentley.Cif.GeometryModel.SDK.AccelerationFormatter*)Module1.@new(1ul);
            Bentley.Cif.GeometryModel.SDK.AccelerationFormatter* val;
            try
            {
                // If Module1.@new returns null, asv is skipped and m_nativeP stays null without an
                // exception.
                val = nativeP != null ? Module1.asv(nativeP) : null;
            }
            catch
            {
                // If asv throws, the block from Module1.@new goes to Module1.delete before the
                // exception is rethrown.
                Module1.delete((void*)nativeP, 1ul);
                throw;
            }
            m_nativeP = val;
            GC.KeepAlive(this);
        }

        private unsafe void ReleaseNative()
        {
            cqu();
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // cqu runs whether disposing is true or false.
            if (disposing)
            {
                cqu();
                return;
            }
            cqu();
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
}
