using Bentley.RalmeNo.Graphics;
using System;
using System.Runtime;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;

namespace Bentley.RalmeNo.Dgn
{
    /// <summary>
    /// Holds a native cut plane pointer. Disposal releases nothing, so the pointer stays owned by
    /// whoever supplied it.
    /// </summary>
    public partial class MstnCutPlane : ICutPlane, IDisposable
    {
        private unsafe Bentley.DgnPlatform.ICutPlane* m_cutPlane;

        /// <summary>
        /// Stored as given, with no null check.
        /// </summary>
        public unsafe MstnCutPlane(Bentley.DgnPlatform.ICutPlane* cutPlane)
        {
            this.m_cutPlane = cutPlane;
        }

        private void Cleanup()
        {
            
        }

        private void CleanupImpl()
        {
            
        }

        /// <summary>
        /// Release the current object
        /// </summary>
        /// <param name="disposing">
        /// Flag to indicate if this object is disposing `(true) or finalizing (false).
        /// </param>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
        }

        /// <summary>
        /// Release the current object
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
