/*
 * Exposes ScalableMeshEntity objects as a lightweight EC class derived from the surface-entity
 * class, built on first access to Class and marked as able to keep its data natively. An
 * object-holder delegate links the entity to its ThreeDSpace. Persistence delegates save and
 * restore the entity. GetProxyForPersistence captures it into a ScalableMeshEntityPersistenceBag,
 * which adds the ScalableMeshElementProxy to the base bag data. SetPersistentProxy restores from
 * such a bag by assigning that proxy and then the base data.
 */
using System;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;
using BD = Bentley.DgnPlatformNET;
using Bentley.RalmeNo.Model.Utilities;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema.XML;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// defines the binder for the <see cref="ScalableMeshEntity"/> object.
    /// </summary>
    public class ECScalableMeshEntityBinder
    {
        private const string CLASS_ScalableMeshEntity = "ScalableMeshEntity";
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Extends the geometric-entity bag with the scalable mesh element proxy, so the proxy
        /// travels with the base entity data through save and restore.
        /// </summary>
        public class ScalableMeshEntityPersistenceBag : ECGeometricEntityBinder.GeometricEntityPersistenceBag
        {
            /// <summary>
            /// Builds a bag from separate parts rather than from an entity; the base receives the
            /// handler flag, sync id and custom properties, and the proxy is kept here.
            /// </summary>
            public ScalableMeshEntityPersistenceBag(bool requiresCivilHandler, SyncId id, Model.CustomPropertiesProxy customProperties, ScalableMeshElementProxy proxy)
                : base(requiresCivilHandler, id, customProperties)
            {
                this.m_proxy = proxy;
            }

            /// <summary>
            /// Captures the base data and the current proxy from a live entity; this is the path
            /// GetProxyForPersistence takes.
            /// </summary>
            internal ScalableMeshEntityPersistenceBag(ScalableMeshEntity ent) : base(ent)
            {
                this.m_proxy = ent.ScalableMeshElementProxy;
            }

            public ScalableMeshElementProxy ScalableMeshElementProxy { get { return m_proxy; } }

            private ScalableMeshElementProxy m_proxy;
        }

        /// <summary>
        /// Gets the ECClass object defined by this binder class.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Parent is the surface-entity class from
                    // ECClassBinder<ECSurfaceEntityBinder>; ScalableMeshEntity.Create is passed as
                    // the factory.
                    m_class = ModelLightweightClass.Create<ScalableMeshEntity>(ECScalableMeshEntityBinder.CLASS_ScalableMeshEntity, ECClassBinder<ECSurfaceEntityBinder>.Class, ScalableMeshEntity.Create);

                    // Tells the DgnECManagr~NET that this instance can store its data in a native DgnECPersistence object.
                    ECHelpers.SetClassCanBeNative(m_class);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);
                }
                return m_class;
            }
        }

        static private IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;
            // Matches on relationship name only, with no direction check, unlike the other binders
            // here.
            if (relation.RelationshipClass.Name == "ThreeDSpace__ScalableMeshEntity")
            {
                return ((ScalableMeshEntity)instance).ThreeDSpaceHolder;
            }

            return objectHolder;
        }

        static private void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // Same name-only match as GetObjectHolder; other relationships are left without any
            // action here.
            if (relation.RelationshipClass.Name == "ThreeDSpace__ScalableMeshEntity")
            {
                ((ScalableMeshEntity)instance).ThreeDSpaceHolder = holder;
                return;
            }
            // other handled in base class
        }

        static private void SetPersistentProxy(Object obj, PersistenceBag bag)
        {
            // Bags of any other type are ignored, leaving the entity unchanged.
            ScalableMeshEntityPersistenceBag ecBag = bag as ScalableMeshEntityPersistenceBag;
            if (ecBag != null)
            {
                ScalableMeshEntity ent = (ScalableMeshEntity)obj;
                // The geometry proxy is assigned first, then AssignTo applies the base bag data to
                // the entity.
                ent.AssignGeometryProxy(ecBag.ScalableMeshElementProxy);
                ecBag.AssignTo(ent);
            }
        }
        static PersistenceBag GetProxyForPersistence(Object obj)
        {
            // Direct cast, so obj must be a ScalableMeshEntity or the cast throws.
            ScalableMeshEntity ent = (ScalableMeshEntity)obj;
            return new ScalableMeshEntityPersistenceBag(ent);
        }
    }
}
