/*
 * Wraps a native image converter behind a managed handle and exposes the raster size that the
 * converter's stream converter reports. Create builds an instance for a file name. Each property
 * getter fetches the stream converter from the native object and then queries it. The only shared
 * state is m_unmanaged: every getter dereferences it, and destructor frees it and sets it to null,
 * so the properties must be read before Dispose.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;
using Bentley.GeometryNET;

namespace Bentley.TerrainModelNET.Formats
    {
    /// <summary>
    /// Provides utilities for terrain model format conversion using imagepp stream conversion API.
    /// </summary>
    public unsafe partial class ImagePPConverter:IDisposable
        {
#pragma warning disable 1591
        /// <summary>
        /// Owned pointer to the native converter object; it stays non-null until destructor
        /// releases it.
        /// </summary>
        internal _ImagePPConverter_Unmanaged* m_unmanaged;
#pragma warning restore 1591

        /// <summary>
        /// Releases the resources associated with this Object<br>
        /// </br>
        /// </summary>
        public void Dispose()
            {
            // Cleanup runs directly here, so SuppressFinalize tells the runtime not to run a
            // finalizer for this instance afterwards.
            Dispose(true);
            GC.SuppressFinalize(this);
            }
#pragma warning disable 1591
        private void destructor()
            {
            _ImagePPConverter_Unmanaged* tmp;
            // Because the pointer is cleared after freeing, a second Dispose finds null and does
            // nothing.
            if (m_unmanaged != null)
                {
                tmp = m_unmanaged;
                // The native destructor runs first, while the memory it works on is still
                // allocated.
                _InteropMethods.destructImagePPConverter((NativeValue8B*)tmp);
                // The raw block is released only after the destructor has finished with it.
                _InteropMethods.Delete(tmp, 8ul);
                m_unmanaged = null;
                }
            // Keeps this instance reachable until the native teardown above has returned.
            GC.KeepAlive(this);
            }
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose ([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]Boolean disposing)
            {
            // Both branches reach destructor: the false branch gets there by calling
            // Dispose(true).
            if (disposing)
                {
                destructor();
                }
            else
                {
                Dispose(true);
                GC.SuppressFinalize(this);
                }
            }
#pragma warning restore 1591

        /// <summary>
        /// Creates a converter instance for a specified file.
        /// </summary>
        /// <returns> A newly created converter instance.</returns>
        public static ImagePPConverter Create (System.String filename)
            {
            // This is only a factory over the constructor, so a call like Create("dem.tif")
            // returns exactly what new ImagePPConverter("dem.tif") would.
            ImagePPConverter _ret = new ImagePPConverter(filename);
            return _ret;
            }
        public ulong Width
            {
            get
                {
                // Two native calls: getStreamConverter extracts the stream converter from the
                // wrapper, and getWidth3 reads the width from it.
                UInt64 managedReturnValue = _InteropMethods.getWidth3(_InteropMethods.getStreamConverter((NativeValue8B*)m_unmanaged));
                // Holds the wrapper alive until both native calls have returned and the value is
                // in managed hands.
                GC.KeepAlive(this);
                return managedReturnValue;
                }
            }
        public ulong Height
            {
            get
                {
                UInt64 managedReturnValue = _InteropMethods.getHeight3(_InteropMethods.getStreamConverter((NativeValue8B*)m_unmanaged));
                GC.KeepAlive(this);
                return managedReturnValue;
                }
            }
        public ulong NumberOfPixels
            {
            get
                {
                // The pixel count is read from the native stream converter rather than computed
                // here from Width and Height.
                UInt64 managedReturnValue = _InteropMethods.getNumberOfPixels3(_InteropMethods.getStreamConverter((NativeValue8B*)m_unmanaged));
                GC.KeepAlive(this);
                return managedReturnValue;
                }
            }
        }
    }
