using System;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Represents a proxy of a <see cref="MeshElement"/>.
    /// </summary>
    public abstract class MeshElementProxy : ElementProxyBase<MeshElement, MeshElementProxy>
        {
        /// <summary>
        /// Gets the main Trace Identifier.
        /// </summary>
        protected override int TraceID(MeshElement element)
            {
            return element.TraceID;
            }

        /// <summary>
        /// Ownership is read from the mesh itself, so the base proxy can decide whether to clone
        /// before holding it.
        /// </summary>
        protected override bool IsOwned(MeshElement element)
            {
            return element.IsOwned;
            }

        protected override void SetIsOwned(MeshElement element)
            {
            element.IsOwned = true;
            }

        protected override MeshElement Clone(MeshElement element)
            {
            // The result of Clone is cast back to a mesh; a clone of another type would come back
            // as null.
            return element.Clone() as MeshElement;
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.MeshElementProxy</code> class.
        /// </summary>
        /// <param name="element">The element input parameter.</param>
        protected MeshElementProxy(MeshElement element)
            : base(element)
            {
            }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.MeshElementProxy</code> class.
        /// </summary>
        /// <param name="isPersistent">Gets whether the instance <code>MeshElementProxy</code> is persistent.</param>
        protected MeshElementProxy(bool isPersistent)
            : base(isPersistent)
            {
            }

        /// <summary>
        /// Gets an element holded.
        /// </summary>
        /// <param name="el">An element to retrieve.</param>
        /// <returns>A <code>MeshElement</code> holded.</returns>
        protected override Object GetLightElementHolder(MeshElement el)
            {
            // Wraps the mesh in a proxy with no database link.
            return new LightMeshElementHolder(el);
            }
        }

    /// <summary>
    /// Represents a light reference of a <see cref="MeshElement"/>
    /// This class defines the only possible class reference to a pure <code>MeshElement</code>
    /// </summary>
    internal class LightMeshElementHolder : MeshElementProxy
        {
        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.LightMeshElementHolder</code> class.
        /// </summary>
        /// <param name="element">The element input parameter.</param>
        public LightMeshElementHolder(MeshElement element)
            : base(element)
            {
            }
        }

    /// <summary>
    /// Represents an abstract proxy of a <see cref="MeshElement"/>, which has a link to the database.
    /// </summary>
    public abstract class PersistentMeshElementProxy : MeshElementProxy
        {
        /// <summary>
        /// Subclasses load the mesh from storage; a null result is returned unchanged.
        /// </summary>
        protected abstract MeshElement GetFromPersistence();

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.PersistentMeshElementProxy</code> class.
        /// </summary>
        /// <param name="isPersistent">Gets whether the instance <code>PersistentMeshElementProxy</code> is persistent.</param>
        protected PersistentMeshElementProxy(bool isPersistent):base(isPersistent)
            { }

        /// <summary>
        /// Sealed so every persistent mesh proxy flags loaded geometry as owned in one place.
        /// </summary>
        protected sealed override MeshElement GetGeometryInternal()
            {
            MeshElement ret = GetFromPersistence();
            if (null != ret)
                {
                // The loaded mesh is marked owned so the base class treats it as already held and
                // does not clone it.
                ret.IsOwned = true;
                }
            return ret; 
            }

        }
    }
