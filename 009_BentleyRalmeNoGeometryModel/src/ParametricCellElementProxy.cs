/*
 * Adapts ParametricCellElement to the generic ElementProxyBase by supplying its element-specific
 * hooks: trace id, ownership flag, cloning and light-holder creation.
 * LightParametricCellElementHolder is the concrete proxy that wraps an already existing element.
 * PersistentParametricCellElementProxy loads its element through the abstract GetFromPersistence
 * and marks a non-null result as owned before returning it. Its GetGeometryInternal is sealed, so
 * subclasses supply only the loading step.
 */
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.GeometryModel.SpatialModel.Services.SpatialStructure;
using Bentley.RalmeNo.GeometryModel.SpatialModel.Utilities;
using Bentley.RalmeNo.GeometryModel.SpatialModel.Utilities.DataPortabilityManagement;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.Dgn.DgnElementManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    public abstract class ParametricCellElementProxy : ElementProxyBase<ParametricCellElement, ParametricCellElementProxy>
    {
        protected override int           TraceID (ParametricCellElement element) { return element.TraceID;  }
        protected override bool          IsOwned (ParametricCellElement element) { return element.IsOwned;  }
        protected override void        SetIsOwned (ParametricCellElement element) { element.IsOwned = true;  }

        protected override
        ParametricCellElement Clone(ParametricCellElement element)
        {
            // The as cast yields null rather than throwing if Clone returns something that is not
            // a ParametricCellElement.
            return element.Clone() as ParametricCellElement;
        }

        protected        ParametricCellElementProxy (ParametricCellElement element)      : base(element) { }
        protected        ParametricCellElementProxy (bool isPersistent)                 : base(isPersistent) { }

        /// <summary>
        /// Wraps el in a new LightParametricCellElementHolder, built through the element-taking
        /// constructor.
        /// </summary>
        protected override object    GetLightElementHolder ( ParametricCellElement el)  { return new LightParametricCellElementHolder(el); }
    };

    class LightParametricCellElementHolder : ParametricCellElementProxy
    {
        public LightParametricCellElementHolder(ParametricCellElement element)
            : base(element)
        {}
    }

    public abstract class PersistentParametricCellElementProxy : ParametricCellElementProxy
    {
        protected        PersistentParametricCellElementProxy (bool isPersistent) : base(isPersistent) { }
        
        protected abstract
        ParametricCellElement GetFromPersistence();
        
        protected sealed override
        ParametricCellElement GetGeometryInternal()
        {
            var curve = GetFromPersistence();
            // A null result from persistence is returned as is, without setting IsOwned.
            if (curve != null)
                curve.IsOwned = true;
            return curve;
        }
    }
}
