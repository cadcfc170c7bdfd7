using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base class for all implementations of proxy for single geometry element. 
    /// Minimizes the number of references from drawingEntites to this object.
    /// </summary>
    /// <typeparam name="ElementT">Type of element to represent</typeparam>
    /// <typeparam name="U">Concrete type used for synchronization</typeparam>
    public abstract class ElementProxyBase<ElementT, U> : ElementProxy 
        where ElementT : class, IDisposable
        where U : ElementProxyBase<ElementT, U>

    {
        /// <summary>
        /// Check Trace ID is same for all proxies
        /// </summary>
        protected abstract int TraceID(ElementT element);

        /// <summary>
        /// Check is owned by all proxies
        /// </summary>
        protected abstract bool IsOwned(ElementT element);

        /// <summary>
        /// Set is owned for all proxies
        /// </summary>
        protected abstract void SetIsOwned(ElementT element);

        /// <summary>
        /// Clone element for deep copy
        /// </summary>
        /// <param name="element">Element to clone</param>
        /// <returns>Cloned element</returns>
        protected abstract ElementT Clone(ElementT element);

        /// <summary>
        /// Encapsulate cloned element in a light element holder to use it in deep copy
        /// </summary>
        protected abstract object GetLightElementHolder(ElementT el);

        #region Snapshot geometry processing
        /// <summary>
        /// Add element to the list of elements in snapshots.
        /// </summary>
        /// <param name="element">Element to be added in the list</param>
        /// <returns>The source geometry</returns>
        private ElementT AddToListOfElementsInSnapshot(ElementT element)
        {
            // With no current geometry nothing is recorded, and the caller gets null rather than
            // the element passed in.
            if (null == this.Geometry)
                return null;

            // The list is created lazily, so a proxy never asked for a snapshot carries no list.
            if (null == m_listOfElementInSnapshots)
                m_listOfElementInSnapshots = new List<ElementT>();

            // Each element is kept once, so it is disposed at most once when the list is released.
            if (!IsInListOfElementsInSnapshot(element))
                m_listOfElementInSnapshots.Add(element);

            return element;
        }

        /// <summary>
        /// Check if the given object is physically in the list of elements in snapshot.
        /// </summary>
        /// <param name="element">Element to check</param>
        /// <returns>True if the element is in the list, otherwise false</returns>
        private bool IsInListOfElementsInSnapshot(ElementT element)
        {
            if (null != m_listOfElementInSnapshots)
            {
                foreach (ElementT list_element in m_listOfElementInSnapshots)
                {
                    // This is a reference comparison: an equal but separate copy does not count as
                    // being in a snapshot.
                    if (list_element == element)
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Dispose and release all objects in the list of elementsin snapshots.
        /// </summary>
        private void ReleaseListOfGeometriesInSnapshots()
        {
            if (null == m_listOfElementInSnapshots)
                return;

            // Elements handed out for snapshots are disposed only here, when the proxy itself is
            // disposed.
            foreach (var g in m_listOfElementInSnapshots)
                g.Dispose();
            m_listOfElementInSnapshots = null;
        }
        #endregion Snapshot geometry processing

        #region Constructors
        /// <summary>
        /// Constructs a temporary proxy out of an element.
        /// </summary>
        /// <param name="geometry">Element</param>
        protected ElementProxyBase(ElementT geometry)
            : base()
        {
            this.Geometry = geometry;
            this.SetIsOwned(geometry);
        }

        /// <summary>
        /// Constructs a persistent proxy.
        /// </summary>
        /// <param name="isPersistent">Hint that this one is persistent</param>
        protected ElementProxyBase(bool isPersistent)
            : base(isPersistent)
        {
        }
        #endregion

        /// <summary>
        /// Release acquired resources
        /// </summary>
        /// <param name="disposing">Managed and unmanaged resources are released</param>
        protected override void Dispose(bool disposing)
        {
            // m_disposed is only read here, so this override does not itself stop a second
            // release.
            if (m_disposed) return;
            if (disposing)
            {
                //release managed resources.
                ReleaseGeometry();
                // The current geometry goes first; if it is in a snapshot it is skipped there and
                // disposed once in this loop.
                ReleaseListOfGeometriesInSnapshots();
            }
        }

        #region Public methods
        /// <summary>
        /// Get the element for snapshot and keep it in the list of elements in snapshots.
        /// </summary>
        /// <returns>The geometry if it exists, or null if it does not</returns>
        public ElementT GetForSnapshot()
        {
            // This may materialize the geometry, so a snapshot request can load an element that
            // was not yet loaded.
            ElementT g = this.GetGeometry();

            if (null == g)
                return null;

            return AddToListOfElementsInSnapshot(g);
        }

        /// <summary>
        /// Release element hold by the proxy.
        /// </summary>
        internal virtual void ReleaseGeometry()
        {
            // An element that a snapshot still refers to is left alive, because undo may restore
            // it; the snapshot list disposes it later.
            if ((null != this.Geometry) && !IsInListOfElementsInSnapshot(this.Geometry))
                this.Geometry.Dispose();

            this.Geometry = null;
        }

        /// <summary>
        /// Synchronizes this representation with a new one.  The new given other
        /// representation takes over.
        /// 
        /// Subclasses should override this operation to perform this properly, call
        /// the base of course.
        /// </summary>
        /// <param name="other">New representation of that geometry resource</param>
        public void Synchronize(U other)
        {
            // Subclasses copy what they need from the other proxy before the current geometry is
            // released.
            SynchronizeInternal(other);
            ReleaseGeometry();
            // After synchronizing, the geometry is dropped and is fetched again through
            // GetGeometryInternal on the next GetGeometry call.
            m_isPersistent = true;
        }

        /// <summary>
        /// Synchronizes this representation with a new one. 
        /// </summary>
        /// <param name="other">New representation of that geometry resource</param>
        protected virtual void SynchronizeInternal(U other)
        {
                        
        }

        /// <summary>
        /// Restore geometry from snapshot.
        /// </summary>
        /// <param name="geometry">Geometry to restore</param>
        /// <param name="isPersistent">Is new geometry persistent</param>
        public void RestoreFromSnapshot(ElementT geometry, bool isPersistent)
        {
            // Restoring the same instance must not release it, or the element being restored would
            // be disposed.
            if (geometry != this.Geometry)
            {
                ReleaseGeometry();
                this.Geometry = geometry;
            }
            m_isPersistent = isPersistent;
        }

        /// <summary>
        /// Gets or materializes the geometry including creating it from
        /// someplace if it was not loaded before.
        /// </summary>
        /// <returns>The corresponding geometry object</returns>
        public ElementT GetGeometry()
        {
            // Loading happens once; a null result is not cached, so the next call tries
            // GetGeometryInternal again.
            if (null == m_geometry)
                m_geometry = GetGeometryInternal();
            return m_geometry;
        }

        /// <summary>
        /// Gets or materializes the geometry including creating it from someplace if it was not loaded before.
        /// </summary>
        /// <returns>The corresponding geometry object</returns>
        protected virtual ElementT GetGeometryInternal()
        {
            return null;
        }
        #endregion Public methods

        private ElementT m_geometry;

        private List<ElementT> m_listOfElementInSnapshots;

        /// <summary>
        /// The actual element represented by the proxy.
        /// </summary>
        protected ElementT Geometry 
        {
            get
            {
                return m_geometry;
            }
            private set 
            {
                m_geometry = value;
            }
        }

        /// <summary>
        /// Sets the visible form of the geometry.
        /// </summary>
        /// <param name="geometry">Visible representation</param>
        public void SetGeometry(ElementT geometry)
        {
            // Check if we can own them; an element already owned elsewhere is copied instead.
            if (null != geometry && geometry != this.Geometry && IsOwned(geometry))
                geometry = Clone(geometry);
            // Setting the same instance again leaves the persistent flag and ownership unchanged.
            if (geometry != this.Geometry)
            {
                // New geometry makes the proxy non-persistent until it is synchronized or
                // restored.
                m_isPersistent = false;
                ReleaseGeometry();
                this.Geometry = geometry;
                // The proxy takes ownership of the new element only after the old one has been
                // released.
                if(null != this.Geometry) SetIsOwned(geometry);
            }
        }

        /// <summary>
        /// When we are synchronizing to another proxy this means that we have someone cloned, 
        /// changed it geometry and we want to put this geometry back to the structure.
        /// 
        /// This function is a poor-men fix for that, until we any proxies as values of their objects in the structure.
        /// </summary>
        internal void TakeInfoFrom(U otherProxy)
        {
            // The snapshot list is shared by reference, so both proxies see the same list, and
            // disposing either one disposes the shared elements.
            m_listOfElementInSnapshots = otherProxy.m_listOfElementInSnapshots;
        }

        /// <summary>
        /// Do deep copy by cloning the element
        /// </summary>
        /// <returns>Cloned light element holder or null is the element does not exist</returns>
        protected override object GetCloneForDeepCopy()
        {
            ElementT g = GetGeometry();

            if (null == g)
                return null;

            // The element is cloned before wrapping, so the copy owns a separate instance and does
            // not share the current geometry.
            return GetLightElementHolder(Clone(g));
        }
    }
}
