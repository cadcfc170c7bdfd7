using Bentley.RalmeNo.Graphics;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;

namespace Bentley.RalmeNo.Dgn
{
    public partial class MstnSprite : ISprite, IDisposable
    {
        /// <summary>
        /// Released through m_marshaller in Cleanup. A wrapper whose marshaller is null never
        /// releases this pointer.
        /// </summary>
        private unsafe Bentley.DgnPlatform.ISprite* m_sprite;
        private unsafe ReleaseMarshaller* m_marshaller;

        private unsafe void Cleanup()
        {
            ReleaseMarshaller* marshaller = m_marshaller;
            if (marshaller != null)
            {
                Bentley.DgnPlatform.ISprite* sprite = m_sprite;
                if (sprite != null)
                {
                    marshaller->release((IRefCounted*)sprite);
                    // Cleared after release so that a repeated Cleanup does not release the same
                    // sprite twice.
                    m_sprite = null;
                }
            }
            // Keeps this wrapper reachable until the native release has finished.
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Expose the wrapped native object to library consumers.
        /// </summary>
        /// <returns>
        /// Returns the native sprite pointer.
        /// </returns>
        internal unsafe Bentley.DgnPlatform.ISprite* getNative()
        {
            return m_sprite;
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
            // Explicit disposal goes through CleanupImpl; the finalizer path uses Cleanup.
            if (disposing)
            {
                CleanupImpl();
            }
            else
            {
                Cleanup();
            }
        }

        /// <summary>
        /// Release the current object
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
