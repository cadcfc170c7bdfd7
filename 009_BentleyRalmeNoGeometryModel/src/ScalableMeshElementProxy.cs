using System;
using Bentley.RalmeNo.Geometry.ScalableMesh;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Represents a proxy of a <see cref="ScalableMeshElement"/>.
    /// </summary>
    public abstract class ScalableMeshElementProxy : ElementProxyBase<ScalableMeshElement, ScalableMeshElementProxy>
        {
        /// <summary>
        /// Gets the main Trace Identifier.
        /// </summary>
        protected override int TraceID(ScalableMeshElement element)
            {
            return element.TraceID;
            }

        /// <summary>
        /// Ownership is read from the terrain element itself, as for solids and meshes.
        /// </summary>
        protected override bool IsOwned(ScalableMeshElement element)
            {
            return element.IsOwned;
            }

        protected override void SetIsOwned(ScalableMeshElement element)
            {
            element.IsOwned = true;
            }

        protected override ScalableMeshElement Clone(ScalableMeshElement element)
            {
            // Returns the same instance, so a proxy and its caller share one object; changes
            // through either are seen by both.
            return element;// Cloning is no longer supported for ScalableMeshElements
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.ScalableMeshElementProxy</code> class.
        /// </summary>
        /// <param name="element">The element input parameter.</param>
        protected ScalableMeshElementProxy(ScalableMeshElement element)
            : base(element)
            {
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.ScalableMeshElementProxy</code> class.
        /// </summary>
        /// <param name="isPersistent">Gets whether the instance <code>ScalableMeshElementProxy</code> is persistent.</param>
        protected ScalableMeshElementProxy(bool isPersistent)
            : base(isPersistent)
            {
            }

        /// <summary>
        /// Gets an element holded.
        /// </summary>
        /// <param name="el">An element to retrieve.</param>
        /// <returns>A <code>ScalableMeshElement</code> holded.</returns>
        protected override Object GetLightElementHolder(ScalableMeshElement el)
            {
            // Returns null, so no light holder is ever produced for terrain elements.
            return null;//no longer required.
            }
        }

    /// <summary>
    /// Represents an abstract proxy of a <see cref="ScalableMeshElement"/>, which has a link to the database.
    /// </summary>
    public abstract class PersistentScalableMeshElementProxy : ScalableMeshElementProxy
        {
        /// <summary>
        /// Subclasses load the terrain element from storage; null is passed through.
        /// </summary>
        protected abstract ScalableMeshElement GetFromPersistence();

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.PersistentScalableMeshElementProxy</code> class.
        /// </summary>
        /// <param name="isPersistent">Gets whether the instance <code>PersistentScalableMeshElementProxy</code> is persistent.</param>
        protected PersistentScalableMeshElementProxy(bool isPersistent)
            : base(isPersistent)
            { }

        /// <summary>
        /// Sealed so loaded terrain elements are always flagged owned here.
        /// </summary>
        protected sealed override ScalableMeshElement GetGeometryInternal()
            {
            ScalableMeshElement ret = GetFromPersistence();
            if (null != ret)
                {
                // Marked owned because this proxy is the only holder of the freshly loaded
                // element.
                ret.IsOwned = true;
                }
            return ret;
            }

        }
    }
