using System;

namespace Bentley.RalmeNo.Objects
{
    public abstract class DomainObjectController : IDisposable
    {
        private bool m_disposed = false;
        public abstract object DomainObject { get; }
        protected abstract void Close();

        public virtual void CloseListeners()
        {
            return;
        }

        public bool IsDisposed
        {
            get { return m_disposed; }
        }

        public virtual void OnSynchronize()
        {

        }
        /// <summary>
        /// Close runs only from an explicit Dispose, never from the finalizer. If Close throws,
        /// m_disposed stays false and a later Dispose calls it again.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!m_disposed)
            {
                if (disposing)
                {
                    Close();
                }

                m_disposed = true;
            }
        }

        #region IDisposable Members

        ~DomainObjectController()
        {
            // Do not change this code.  Put cleanup code in Dispose(bool disposing) above.
            Dispose(false);
        }

        // This code added to correctly implement the disposable pattern.
        public void Dispose()
        {
            // Do not change this code.  Put cleanup code in Dispose(bool disposing) above.
            Dispose(true);
            // Once disposed explicitly, the finalizer has nothing left to do.
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
