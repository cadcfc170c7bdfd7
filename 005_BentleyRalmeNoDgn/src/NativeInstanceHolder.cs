/*
 * Holds native pointers to a marshaller and a DGN EC instance and follows the dispose pattern:
 * explicit disposal runs Cleanup, and a call with disposing false runs Release instead.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using Bentley.DgnPlatform;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Dgn
{
    internal unsafe partial class NativeInstanceHolder : IDisposable
    {
        private ReleaseMarshaller* m_marshaller;
        public DgnECInstance* m_inst;

        [HandleProcessCorruptedStateExceptions]
        protected unsafe virtual void Dispose([MarshalAs (UnmanagedType.U1)]bool disposing)
        {
            if (disposing)
            {
                Cleanup();
            }
            else
            {
                Release();
            }
        }
        public unsafe void Dispose()
        {
            // Passing true selects the Cleanup branch rather than Release.
            this.Dispose(true);
            // Asks the runtime not to finalize this object once Cleanup has run.
            GC.SuppressFinalize(this);
        }
    }
}
