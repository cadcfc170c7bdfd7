using System;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.Dgn
    {
    /// <summary>
    /// This class is used for restore the host adopted by the ThreadHostAdopter instance
    /// when its using block is complete
    /// </summary>
    public partial class ThreadHostAdopter : IDisposable
        {
        /// <summary>
        /// Becomes true only when a different host was adopted, so a null or already-current target
        /// leaves nothing to restore.
        /// </summary>
        bool m_restore = false;
        unsafe Bentley.DgnPlatform.DgnPlatformLib.Host* m_native;

        /// <summary>
        /// Initializes a new instance of the ThreadHostAdopter class.
        /// If the new host is different from the current host, 
        /// the new host become the current host until the using block is exited.
        /// </summary>
        /// <param name="targetHost"></param>
        public unsafe ThreadHostAdopter(DgnHost targetHost)
            {
            if (targetHost != null)
                {
                // Get the current host from native codes
                m_native = (Bentley.DgnPlatform.DgnPlatformLib.Host*)NativeCP.GetHostP();
                
                // If the host that would be used is the same as the current host, none of the below is necessary
                if ((IntPtr)DgnHost.GetNativeHostP(targetHost) == (IntPtr)m_native)
                    {
                    System.GC.KeepAlive(this); //  Ensure that this object is not collected early.
                    return;
                    }

                // Set before adopting, because m_native now holds the host to bring back on
                // disposal.
                m_restore = true;

                DgnPlatformLib.AdoptHost(targetHost);
                System.GC.KeepAlive(this); //  Ensure that this object is not collected early.
                }
            }

        ~ThreadHostAdopter()
            {
            OnDestroy();
            // Passing false skips OnDispose, so the finalizer thread never touches the host.
            Dispose(false);
            }
        
        private void OnDestroy() { }

        /// <summary>
        /// Reset to the original host
        /// </summary>
        /// <param name="disposing"></param>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs (System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
            {
            // General protocol for IDisposable is for this function to ignore unreferenced vars when not disposing
            if (disposing)
                OnDispose();
            }

        /// <summary>
        /// Dispose the initialized ThreadHostAdopter
        /// </summary>
        public void Dispose()
            {
            Dispose(true);
            // After Dispose(true) the finalizer is no longer needed.
            System.GC.SuppressFinalize(this);
            }
        } // ThreadHostAdopter

    } // namespace Bentley.RalmeNo.Dgn
