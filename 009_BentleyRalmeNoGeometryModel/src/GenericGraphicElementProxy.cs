using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.GeometryNET;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.Geometry.Gpr;
using Bentley.RalmeNo.Objects;



namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Proxy over a GenericGeometricElement; the base class handles ownership through these
    /// overrides, which only forward to the element.
    /// </summary>
    public class GenericGraphicElementProxy : ElementProxyBase<Bentley.RalmeNo.Geometry.GenericGeometricElement, GenericGraphicElementProxy>
    {
        protected override GenericGeometricElement Clone(GenericGeometricElement element)
        {
            return element.Clone();
        }


        /// <summary>
        /// Marks the element as owned by this proxy; only ever sets true, never releases ownership.
        /// </summary>
        protected override void SetIsOwned(GenericGeometricElement element)
        {
            element.IsOwned = true;
        }


        protected override bool IsOwned(GenericGeometricElement element)
        {
            return element.IsOwned;
        }


        protected override int TraceID(GenericGeometricElement element)
        {
            return element.TraceID;
        }


        internal GenericGraphicElementProxy(GenericGeometricElement element) : base(element) { }

        protected GenericGraphicElementProxy(bool isPersistent) : base(isPersistent) { }

        /// <summary>
        /// Light elements are wrapped in a behaviorless holder rather than another full proxy.
        /// </summary>
        protected override object GetLightElementHolder(Bentley.RalmeNo.Geometry.GenericGeometricElement el)
        {
            return new LightGraphicElementHolder(el);
        }
    }


    /// <summary>
    /// A class that has no behavior, used to hold light elements.
    /// </summary>
    internal class LightGraphicElementHolder : GenericGraphicElementProxy
    {
        public LightGraphicElementHolder(GenericGeometricElement element) : base(element) { }
    }


    public abstract class PersistentGenericGraphicElementProxy : GenericGraphicElementProxy
    {
        protected abstract GenericGeometricElement GetFromPersistence();
        protected PersistentGenericGraphicElementProxy(bool isPersistent) : base(isPersistent) { }

        /// <summary>
        /// We need to be a tad more physcial when dealing with persisted graphics, because pulling a
        /// non-owning element from the graphics database will cause the shared graphic database to someday
        /// free the element. So we own all objects from GetFromPersistence().
        /// </summary>
        protected sealed override GenericGeometricElement GetGeometryInternal()
        {
            // The result may be null; it is passed back unchanged in that case.
            GenericGeometricElement geom = GetFromPersistence();

            // Owning every element read from persistence keeps the shared graphics database from
            // freeing it while this proxy still holds it.
            if (geom != null)
                geom.IsOwned = true;

            return geom;
        }
    }
}
