using System;
using RalmeNo = Bentley.RalmeNo;

namespace Bentley.RalmeNo.Geometry
{
    #region GenericGeometricElement
    /// <summary>
    /// Represent a generic geometric element.
    /// </summary>
    public abstract class GenericGeometricElement : System.IDisposable
    {
        #region Public Fields
        /// <summary>
        /// Indicate whether the object's lifetime should be controlled by the native C++ object.
        /// </summary>
        public bool IsOwned;
        /// <summary>
        /// Indicate whether the object has been disposed.
        /// </summary>
        protected bool m_isDisposed;
        #endregion
        
        #region Public Methods
        /// <summary>
        /// Clone this object.
        /// </summary>
        /// <returns>A copy of this object.</returns>
        public abstract GenericGeometricElement Clone();
        /// <summary>
        /// Calculate range.
        /// </summary>
        /// <returns>Range.</returns>
        public abstract Bentley.GeometryNET.DRange3d CalculateRange();
        /// <summary>
        /// Transform this object with given transform in place.
        /// </summary>
        /// <param name="transform">Transform used to transform this object.</param>
        public abstract GenericGeometricElement Transform(Bentley.GeometryNET.DTransform3d transform);
        /// <summary>
        /// Check if this object is the same as another object.
        /// </summary>
        /// <param name="other">Another object.</param>
        /// <returns>True if they are the same.</returns>
        public abstract bool IsSame(GenericGeometricElement other);

        /// <summary>
        /// Get trace ID
        /// </summary>
        public int TraceID
        {
            get
            {
                // The base class has no trace identity, so this always returns 0 unless a member
                // hiding it is declared.
                return 0;
            }
        }

        #endregion

        public void Dispose()
        {
            Dispose(true);
            // This runs only after Dispose(true) returns, so a finalizer declared by a derived
            // class is skipped once cleanup is done.
            System.GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Overrides should release their own resources while m_isDisposed is still false, then
        /// call this base method to set the flag.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            // The flag is set once and never cleared, so a second Dispose call does nothing here.
            if (!this.m_isDisposed)
            {
                this.m_isDisposed = true;
            }
        }
    }
    #endregion
}
