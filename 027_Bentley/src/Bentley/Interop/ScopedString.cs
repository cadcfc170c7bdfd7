/*
 * Holds a managed string and marshals it to a native ANSI buffer the first time one is requested.
 * The buffer is cached, so repeated calls return the same pointer until Dispose frees it. A null
 * input is remembered as isNull; then every accessor returns zero or a null pointer and nothing is
 * allocated.
 */
#define CODE_ANALYSIS

using System;
using System.Runtime.InteropServices;
using System.Diagnostics.CodeAnalysis;

namespace Bentley.Interop {
    internal class ScopedString: IDisposable
    {
        #region Private members

        bool   isNull;
        string managedString;
        long   nativeAnsiString = 0;
        unsafe char* nativeUCS2String = null;

        #endregion

        #region Constructors
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public ScopedString (ScopedString scopedString)
        {
            this.isNull = scopedString.isNull;
            this.managedString = scopedString.managedString;
        }
        public ScopedString (string managedString)
        {
            if (null == managedString)
            {
                isNull = true;
            }
            else
            {
                isNull = false;
                this.managedString = managedString;
            }
        }
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        private ScopedString ()
        {}

        #endregion

        #region IDispose Implementation
        
        /// <summary>
        /// Method to release all of the native pointers.
        /// </summary>
        private unsafe void ReleasePointers ()
        {
            // When isNull is true no buffer was ever allocated, so nothing is freed; the fields
            // are zeroed after freeing so that a second dispose does not free twice.
            if (!isNull)
            {                
                if (0 != nativeAnsiString) 
                    Marshal.FreeHGlobal (new IntPtr (nativeAnsiString));
                nativeAnsiString = 0;

                if (null != nativeUCS2String) 
                    Marshal.FreeHGlobal ((IntPtr)nativeUCS2String);
                nativeUCS2String = null;
            }
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public uint GetLength ()
        {
            if (isNull) 
                return 0;

            // Length counts the UTF-16 characters of the managed string, not the bytes of the ANSI
            // buffer.
            return (uint)managedString.Length; 
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public IntPtr AnsiAsIntPtr ()
        {
            if (isNull) 
                return IntPtr.Zero;

            // The buffer is created once and stored as a 64-bit integer; later calls, including
            // those through Ansi, reuse it, so the pointer stays valid only until Dispose.
            if (0 == nativeAnsiString)
            {
                IntPtr tmpPtr = Marshal.StringToHGlobalAnsi(managedString);
                nativeAnsiString = tmpPtr.ToInt64();
            }

            return new IntPtr (nativeAnsiString);                
        }
    
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public unsafe sbyte * Ansi()
        {
            if (isNull) 
                return (sbyte *) 0;

            IntPtr tmpPtr = AnsiAsIntPtr();
            return (sbyte *) tmpPtr.ToPointer ();
        }

        protected virtual void Dispose (bool disposing)
        {
            if (disposing)
            {
                // get rid of unmanaged pointers.
                ReleasePointers();
            } 

        }
        public void Dispose ()
        {
            Dispose (true);
            GC.SuppressFinalize (this);
        }

        #endregion
    }
}
