using System;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Represents a proxy of a <see cref="SolidElement"/>.
    /// </summary>
    public abstract class SolidElementProxy : ElementProxyBase<SolidElement, SolidElementProxy>
        {
        /// <summary>
        /// Gets the main Trace Identifier.
        /// </summary>
        protected override int TraceID(SolidElement element)
            {
            return element.TraceID;
            }

        /// <summary>
        /// Ownership is tracked on the element itself, so the base proxy can tell whether it must
        /// clone before taking it over.
        /// </summary>
        protected override bool IsOwned(SolidElement element)
            {
            return element.IsOwned;
            }

        /// <summary>
        /// Marks the element as held by a proxy; the setter only ever sets true here.
        /// </summary>
        protected override void SetIsOwned(SolidElement element)
            {
            element.IsOwned = true;
            }

        /// <summary>
        /// The clone lets a proxy hold its own copy when the given element already belongs to
        /// something else.
        /// </summary>
        protected override SolidElement Clone(SolidElement element)
            {
            return element.Clone();
            }

        /// <summary>
        /// Initializes a new instance of Bentley.RalmeNo.GeometryModel.SolidElementProxy class.
        /// </summary>
        /// <param name="element">The element input parameter.</param>
        protected SolidElementProxy(SolidElement element)
            : base(element)
            {
            }

        /// <summary>
        /// Initializes a new instance of Bentley.RalmeNo.GeometryModel.SolidElementProxy class.
        /// </summary>
        /// <param name="isPersistent">Gets whether the instance <code>SolidElementProxy</code> is persistent.</param>
        protected SolidElementProxy(bool isPersistent)
            : base(isPersistent)
            {
            }

        /// <summary>
        /// Gets an element holded.
        /// </summary>
        /// <param name="el">An element to retrieve.</param>
        /// <returns>A <code>SolidElement</code> holded.</returns>
        protected override Object GetLightElementHolder(SolidElement el)
            {
            // The light holder wraps the element in a new proxy without a database link.
            return new LightSolidElementHolder(el);
            }

        /// <summary>
        /// Gets whether the element in the proxy is a smart solid feature.
        /// </summary>
        /// <returns>A boolean indicating whether the element in the proxy is a smart solid feature.</returns>
        public virtual bool IsSmartFeature()
            {
            // Plain solid proxies are never smart features; subclasses override both members
            // together.
            return false;
            }

        /// <summary>
        /// Gets the smart feature element of the proxy, or <code>null</code> if there is none.
        /// </summary>
        public virtual SolidElement GetSmartFeatureElement()
            {
            return null;
            }
        }

    /// <summary>
    /// Represents a light reference of a <see cref="SolidElement"/>
    /// This class defines the only possible class reference to a pure <code>SolidElement</code>
    /// </summary>
    internal class LightSolidElementHolder : SolidElementProxy
        {
        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.LightSolidElementHolder</code> class.
        /// </summary>
        /// <param name="element">The element input parameter.</param>
        public LightSolidElementHolder(SolidElement element)
            : base(element)
            {
            }
        }

    /// <summary>
    /// Represents an abstract proxy of a <see cref="SolidElement"/>, which has a link to the database.
    /// </summary>
    public abstract class PersistentSolidElementProxy : SolidElementProxy
        {
        /// <summary>
        /// Subclasses load the solid from storage; returning null is allowed and is passed through
        /// unchanged.
        /// </summary>
        protected abstract SolidElement GetFromPersistence();

        /// <summary>
        /// Initializes a new instance of Bentley.RalmeNo.GeometryModel.PersistentSolidElementProxy class.
        /// </summary>
        /// <param name="isPersistent">Gets whether the instance <code>PersistentSolidElementProxy</code> is persistent.</param>
        protected PersistentSolidElementProxy(bool isPersistent):base(isPersistent)
            { }

        /// <summary>
        /// Sealed so every persistent solid proxy marks loaded geometry as owned the same way.
        /// </summary>
        protected sealed override SolidElement GetGeometryInternal()
            {
            SolidElement ret = GetFromPersistence();
            if (null != ret)
                {
                // A freshly loaded solid belongs to this proxy, so it is flagged owned to keep the
                // base class from cloning it again.
                ret.IsOwned = true;
                }
            return ret; 
            }
        }
    }
