using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Geometry
{
    #region SolidElement
    /// <summary>
    /// Represent a solid element geometry.
    /// </summary>
    public abstract class SolidElement : System.IDisposable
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
            // This is a plain flag. Nothing in this class reads it, including Dispose, so any
            // effect of setting it comes from derived classes or callers.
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

        public virtual Object KernelEntity
        {
            get
            {
                // This always returns null in the base class. Only a derived class that overrides
                // this property exposes an object, so callers must handle null.
                return null;
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Clone this object.
        /// </summary>
        /// <returns>A copy of this object.</returns>
        public abstract SolidElement Clone();
        /// <summary>
        /// Drape a point onto the solid element.
        /// </summary>
        /// <param name="point">Point for drape.</param>
        public abstract IEnumerable<Bentley.GeometryNET.DPoint3d> DrapePoint(Bentley.GeometryNET.DPoint3d point);
        /// <summary>
        /// Drape points onto the bottom(s) of the solid. If the solid has multiple bottoms, each of them will be draped.
        /// </summary>
        /// <param name="points">Points for drape.</param>
        public abstract IEnumerable<Bentley.GeometryNET.DPoint3d> DrapePointsBottom(IEnumerable<Bentley.GeometryNET.DPoint3d> points);
        /// <summary>
        /// Get the point of solid's top that has the same x and y coordinates with the input point.
        /// </summary>
        /// <param name="point">The input point.</param>
        /// <param name="tolerance">The tolerance for x and y coordinate.</param>
        public abstract Bentley.GeometryNET.DPoint3d DrapePointTop(Bentley.GeometryNET.DPoint3d point, double tolerance);
        /// <summary>
        /// Drape the input point onto the bottom (or the closest bottom) of the solid. The input point will be first projected onto XY plane, before segment intersection testing.
        /// </summary>
        /// <param name="point">The input point.</param>
        /// <param name="tolerance">The tolerance for intersection testing.</param>
        /// <returns>The output point.</returns>
        public abstract Bentley.GeometryNET.DPoint3d DrapePointBottom(Bentley.GeometryNET.DPoint3d point, double tolerance);

        /// <summary>
        /// Transform this object with given transform in place.
        /// </summary>
        /// <param name="transform">Transform used to transform this object.</param>
        public abstract SolidElement Transform(Bentley.GeometryNET.DTransform3d transform);
        /// <summary>
        /// Calculate volume.
        /// </summary>
        /// <returns>Volume result.</returns>
        public abstract double CalculateVolume();
        /// <summary>
        /// Calculate surface area.
        /// </summary>
        /// <returns>Surface area result.</returns>
        public abstract double CalculateSurfaceArea();
        /// <summary>
        /// Calculate range.
        /// </summary>
        /// <returns>Range.</returns>
        public abstract Bentley.GeometryNET.DRange3d CalculateRange();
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
            // The flag is set once and never cleared, so repeated Dispose calls after the first do
            // nothing in this class.
            if (!this.m_isDisposed)
            {
                this.m_isDisposed = true;
            }
        }
    }
    #endregion
}
