using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;

namespace Bentley.Interop
{
    // Helper class for scoped unicode strings.  Default PInvoke for string turns into an ANSI string.
    //! A default class for passing a string between managed and native code with memory free after going
    //! out of scope managed.
    //!
    //! The lesson learned is the object must survive the life of the receiving call.  So the source call
    //! of the managed method, as well as the receiving unmanaged native method needs to have this
    //! wrapped or the memory will be free before the expected lifetime of tne returned value.
    internal unsafe class ScopedString : IDisposable
    {
        /// <summary>
        /// Once set, no native buffer is ever allocated, and the accessors return zero, null or an
        /// empty length.
        /// </summary>
        private bool isNull;
        private string managedString;  // Owned by caller - could be released

        /// <summary>
        /// Stored as a long and not as an IntPtr; zero means nothing has been allocated yet.
        /// </summary>
        private long nativeAnsiString;   // ScopedString class is responsible for freeing AND retaining this memory
        private char* nativeUCS2String;   // ScopedString class is responsible for freeing AND retaining this memory

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public ScopedString(ScopedString scopedString)
        {
            // Copies only the managed text and the null flag, so the copy allocates and frees its
            // own native buffers and never shares them with the source.
            isNull = scopedString.isNull;
            managedString = scopedString.managedString;
        }

        public ScopedString(string managedString)
        {
            if (null == managedString)
            {
                this.isNull = true;
            }
            else
            {
                this.isNull = false;
                this.managedString = managedString;
            }
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        private ScopedString()
        {
        }

        /// <summary>
        /// Resets each pointer after freeing it, so a second Dispose cannot free the same block
        /// twice.
        /// </summary>
        private void CleanUpUnmanagedResources()
        {
            if (!isNull)
            {
                if (0 != nativeAnsiString)
                {
                    Marshal.FreeHGlobal((IntPtr)nativeAnsiString);
                    nativeAnsiString = 0;
                }

                if (null != nativeUCS2String)
                {
                    Marshal.FreeHGlobal((IntPtr)nativeUCS2String);
                    nativeUCS2String = null;
                }
            }
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public uint GetLength()
        {
            if (isNull)
            {
                return 0;
            }
            // Counts UTF-16 code units, not bytes or characters, so a surrogate pair counts as 2.
            return (uint)managedString.Length;
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public IntPtr AnsiAsIntPtr()
        {
            if (isNull)
            {
                return IntPtr.Zero;
            }
            // Allocates lazily on the first request; later calls reuse the same buffer until
            // Dispose.
            if (0 == this.nativeAnsiString)
            {
                // Do this before the return (via implicit conversion to IntPtr)
                IntPtr value = Marshal.StringToHGlobalAnsi(managedString);
                this.nativeAnsiString = (long)value;
            }
            return (IntPtr)nativeAnsiString;
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public sbyte* Ansi()
        {
            if (isNull) return null;
            void* pPointer = AnsiAsIntPtr().ToPointer();
            return (sbyte*)pPointer;
        }

        /// <summary>
        /// The UTF-16 copy, made on the first request and kept until Dispose; null for a null string.
        /// </summary>
        public char* Uni()
        {
            if (isNull) return null;
            if (null == nativeUCS2String)
            {
                nativeUCS2String = (char*)Marshal.StringToHGlobalUni(managedString).ToPointer();
            }
            return nativeUCS2String;
        }

        /// <summary>
        /// There is no finalizer, so native memory is released only through an explicit Dispose; an
        /// instance that is never disposed leaks its buffers.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool explicitDisposing)
        {
            if (explicitDisposing)
            {
                CleanUpUnmanagedResources();
            }
        }

        // Used to release and dependent manage (finalize) managed objects based on determinism.
        public void Dispose()
        {
            Dispose(true);

            GC.SuppressFinalize(this);
        }
    }
}
