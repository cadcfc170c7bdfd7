using System;

namespace BraviLia
{
    /// <summary>
    /// Small null-guard helpers used around library and platform objects.
    /// </summary>
    public class ObjectUtility
    {
        /// <summary>
        /// Disposes <param name="disposable"/> only if the # is not null.
        /// </summary>
        /// <returns>IsDisposed</returns>
        public static bool DisposeIfValid(IDisposable disposable)
        {
            return OnValidObject(disposable, () => { disposable.Dispose(); } );
        }

        /// <summary>
        /// Performs a null check on # and then performs the operation.
        /// </summary>
        /// <returns> True if operation was performed</returns>
        public static bool OnValidObject(Object o, System.Action action)
        {
            // A null object skips the action and returns false, which callers use as a silent
            // no-op.
            if (o != null) { action(); return true; }
            return false; 
        }
    }
}
