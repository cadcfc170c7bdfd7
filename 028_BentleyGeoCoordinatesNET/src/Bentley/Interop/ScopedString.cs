/*
 * Holds a managed string and hands out native copies of it on demand. AnsiAsIntPtr and Ansi give
 * an ANSI copy, and Uni gives a UTF-16 copy. Each copy is allocated through Marshal on its first
 * request and cached in a field. Dispose frees both copies, so callers wrap an instance in a using
 * block and stop using the returned pointers once it ends.
 */
using System;
using System.Runtime.InteropServices;
using System.Diagnostics.CodeAnalysis;

namespace Bentley.Interop
{
    internal class ScopedString : IDisposable
    {
        #region private variables
        /// <summary>
        /// True when built from a null string; every accessor then returns zero or null without
        /// allocating anything.
        /// </summary>
        private bool isNull;
        private String managedString;
        /// <summary>
        /// Address of the ANSI copy stored as a long; it stays 0 until AnsiAsIntPtr allocates it.
        /// </summary>
        private long nativeAnsiString;
        private unsafe char* nativeUCS2String; 
        #endregion

        #region constructors

        /// <summary>
        /// Copies only the string and the null flag, not the native buffers, so the new instance
        /// allocates and frees its own copies independently of the source.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public ScopedString(ScopedString scopedString)
        {
            this.isNull = scopedString.isNull;
            this.managedString = scopedString.managedString;
        }

        /// <summary>
        /// Makes the same copy as the constructor above; passing by ref does not change what is
        /// copied.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public ScopedString(ref ScopedString scopedString)
        {
            this.isNull = scopedString.isNull;
            this.managedString = scopedString.managedString;
        }

        public ScopedString(String managedString)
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

#pragma warning disable 169
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        private ScopedString() { }
#pragma warning restore 169
        #endregion

        #region private methods
        private unsafe void FreeNativeStrings()
        {
            // A null string never allocated a buffer, so there is nothing to release.
            if (isNull == true) return;
            long nativeString = this.nativeAnsiString;
            if (0 != nativeString)
            {
                Marshal.FreeHGlobal((IntPtr)nativeString);
                // Zeroing each field after freeing keeps a second Dispose from freeing the same
                // block twice and lets a later accessor call allocate a fresh copy.
                this.nativeAnsiString = 0;
            }
            char* nativeUCSString = this.nativeUCS2String;
            if (null != nativeUCSString)
            {
                Marshal.FreeHGlobal((IntPtr)nativeUCSString);
                this.nativeUCS2String = null;
            }
        }
        #endregion

        #region public methods
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public UInt32 GetLength()
        {
            if (this.isNull) return 0;
            // Counts the UTF-16 code units of the managed string, not the bytes of the ANSI copy.
            return (UInt32)this.managedString.Length;
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public IntPtr AnsiAsIntPtr()
        {
            if (isNull) return IntPtr.Zero;

            // Allocates only on the first call; later calls return the same cached block.
            if (0L == nativeAnsiString)
            {
                IntPtr result = Marshal.StringToHGlobalAnsi(managedString);
                nativeAnsiString = (long)result;
            }
            return (IntPtr)nativeAnsiString;
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public unsafe sbyte* Ansi()
        {
            if (isNull) return (sbyte*)0; //nullptr

            // Shares the cached block with AnsiAsIntPtr, so both views point at the same memory.
            IntPtr ptr = AnsiAsIntPtr();
            return (sbyte*)ptr.ToPointer();
        }

        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Native blocks are freed only when disposing is true; a call with false releases
            // nothing.
            if (disposing)
            {
                FreeNativeStrings();
            }
        }

        /// <summary>
        /// The UTF-16 copy, made on the first request and kept until Dispose; null for a null string.
        /// </summary>
        public unsafe char* Uni()
        {
            if (isNull) return null;
            if (null == nativeUCS2String)
            {
                // Allocated with StringToHGlobalUni, so FreeNativeStrings can release it with
                // FreeHGlobal.
                nativeUCS2String = (char*)Marshal.StringToHGlobalUni(managedString).ToPointer();
            }
            return nativeUCS2String;
        }
        #endregion

        #region IDisposable methods
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
