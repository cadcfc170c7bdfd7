using System;

using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Dgn.ElementIntegration;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// This class holds a DTMElement object in a disconnected manner, that is not used by geometry manager
    /// </summary>
    public abstract class DTMElementProxy : ElementProxyBase<DTMElement, DTMElementProxy>
    {
        /// <summary>
        /// The last modification time of the DTM
        /// </summary>
        protected DateTime m_modifiedTime;

        /// <summary>
        /// See <see cref="ElementProxyBase.TraceID"/>
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        protected override int TraceID(DTMElement element)
        {
            // Each override simply forwards to the DTMElement; a null element throws.
            return element.TraceID;
        }

        /// <summary>
        /// See <see cref="ElementProxyBase.IsOwned"/>
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        protected override bool IsOwned(DTMElement element)
        {
            return element.IsOwned;
        }

        /// <summary>
        /// See <see cref="ElementProxyBase.SetIsOwned"/>
        /// </summary>
        /// <param name="element"></param>
        protected override void SetIsOwned(DTMElement element)
        {
            // Sets ownership to true only; no override here clears it.
            element.IsOwned = true;
        }

        /// <summary>
        /// See <see cref="ElementProxyBase.Clone"/>
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        protected  override DTMElement Clone(DTMElement element)
        {
            // Returns null if Clone does not return a DTMElement.
            return element.Clone() as DTMElement;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="element"></param>
        protected DTMElementProxy(DTMElement element)
            :base(element)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="isPersistent"></param>
        protected DTMElementProxy(bool isPersistent)
            : base(isPersistent)
        {
        }

        /// <summary>
        /// See <see cref="ElementProxyBase.GetLightElementHolder"/>
        /// </summary>
        protected override object GetLightElementHolder(DTMElement el)
        {
            // A light holder is built around the given element, not around a copy.
            return new LightDTMElementHolder(el);
        }

        /// <summary>
        /// See <see cref="ElementProxyBase.ReleaseGeometry"/>
        /// </summary>
        internal override void ReleaseGeometry()
        {
            // The pending DTM changes are committed before the base releases the geometry, so they
            // are not lost when it is dropped.
            if (Geometry != null && Geometry.DTM != null)
            {
                //Commit the cached changes to the DTM so they can be accessed later
                Geometry.DTM.Commit();
            }
            base.ReleaseGeometry();
        }

        /// <summary>
        /// Checks for changes since last access
        /// </summary>
        /// <returns></returns>
        public override bool HasChanged()
        {
            // Matching times are taken as unchanged without asking the base; when they differ, the
            // base makes the decision. Geometry and its DTM must not be null here.
            if (Geometry.DTM.LastModifiedTime.Equals(m_modifiedTime))
            {
                return false;
            }
            return base.HasChanged();
        }

        /// <summary>
        /// Force the synchronization with the persistent dtm
        /// </summary>
        public void SyncModifiedTime()
        {
            // Taking the current time makes the next HasChanged report false until the DTM is
            // modified again.
            m_modifiedTime = Geometry.DTM.LastModifiedTime;
        }
    }

    /// <summary>
    /// Light proxy
    /// </summary>
    internal class LightDTMElementHolder : DTMElementProxy
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        public LightDTMElementHolder(DTMElement element)
            : base(element)
        {
        }
    }

    /// <summary>
    /// This class holds a DTMElement object in a disconnected manner, that is not used by geometry manager
    /// </summary>
    public abstract class PersistentDTMElementProxy : DTMElementProxy
    {
        /// <summary>
        /// abstract method to get the DTM element from persistence
        /// </summary>
        /// <returns></returns>
        protected abstract DTMElement GetFromPersistence();

        /// <summary>
        /// Constructor
        /// </summary>
        protected PersistentDTMElementProxy(bool isPersistent)
            :base(isPersistent)
        {
        }

        /// <summary>
        /// see <see cref="ElementProxyBase.GetGeometryInternal"/>
        /// </summary>
        /// <returns></returns>
        sealed protected override DTMElement GetGeometryInternal()
        {
            // Loading from persistence records the time and marks the element owned at the same
            // point, so HasChanged compares against this load.
            DTMElement element = GetFromPersistence();
            if (null != element)
            {
                m_modifiedTime = element.DTM.LastModifiedTime;
                element.IsOwned = true;
            }
            // May return null when persistence gives no element; in that case the time and
            // ownership are left as they were.
            return element;
        }
    }
}
