using System;

namespace Bentley.RalmeNo.Geometry
{
    #region CellElement
    /// <summary>
    /// Represent a cell element geometry.
    /// </summary>
    public abstract class CellElement : System.IDisposable
    {
        #region Private Fields
        private bool m_isOwned;
        #endregion

        #region Protected Fields
        /// <summary>
        /// Indicate whether the object has been disposed.
        /// </summary>
        protected bool m_isDisposed;
        #endregion

        #region Public Properties
        /// <summary>
        /// Indicate whether the object's lifetime should be controlled by the native C++ object.
        /// </summary>
        public bool IsOwned
        {
            get { return m_isOwned; }
            set { m_isOwned = value; }
        }

        public int TraceID
        {
            get
            {
                // The base class has no trace identity, so this always returns 0.
                return 0;
            }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Clone this object.
        /// </summary>
        /// <returns>A copy of this object.</returns>
        public abstract CellElement Clone();
        /// <summary>
        /// Transform this object with given transform in place.
        /// </summary>
        /// <param name="transform">Transform used to transform this object.</param>
        public abstract CellElement Transform(Bentley.GeometryNET.DTransform3d transform);
        public void Dispose()
        {
            Dispose(true);
            // This runs only after Dispose(true) finishes, so a finalizer declared by a derived
            // class is skipped once resources have been released.
            System.GC.SuppressFinalize(this);
        }
        protected virtual void Dispose(bool disposing)
        {
            // This guard makes repeated Dispose calls no-ops after the first. Overrides should
            // check m_isDisposed the same way before releasing their own resources.
            if (!this.m_isDisposed)
            {
                this.m_isDisposed = true;
            }
        }
        #endregion
    }
    #endregion
}
