/*
 * Wraps two native annotation-group objects, an alias match and a set of frame margins, each held
 * as a raw pointer that GetNative exposes as a native-sized integer. Dispose(true) passes cleanup
 * to ReleaseNative, Dispose(false) does nothing, and the public Dispose also suppresses
 * finalization.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.Dgn
{
	public partial class AnnotationGroupAliasMatch : IDisposable
	{
        public unsafe nint GetNative()
        {
            // Returns the stored address unchanged, so a zero result means no native alias match
            // is attached.
            return (IntPtr)((void*)this.m_nativeAliasMatch);
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.ReleaseNative();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        private unsafe Bentley.Cif.Dgn.AnnotationGroupAliasMatch* m_nativeAliasMatch;
	}

    public partial class AnnotationGroupFrameMargins : IDisposable
    {
        public unsafe nint GetNative()
        {
            return (IntPtr)((void*)this.m_nativeFrameMargins);
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.ReleaseNative();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        private unsafe Bentley.Cif.Dgn.AnnotationGroupFrameMargins* m_nativeFrameMargins;
    }
}
