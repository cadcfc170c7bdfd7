/*
 * Binds DTMEntity to its EC schema class and supplies the hooks the EC layer uses for change
 * tracking, relationship lists and holders, persistence, and access to the underlying DTMElement.
 * On the first read of Class, the class is created under the surface entity class, marked as able
 * to be native, and given each group of delegates in turn. A snapshot keeps the base geometric
 * state plus the entity's last-modified time, so that a later comparison detects edits to the
 * surface. Persistence goes through DTMEntityPersistenceBag. GetProxyForPersistence captures a
 * live entity into a bag, and SetPersistentProxy applies a bag's MS name and geometry proxy back
 * onto an entity before the bag's own AssignTo runs.
 */
using System;
using System.Collections;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Supplies EC binding, discovery and persistence capabilities for the <see cref="DTMEntity"/> class.
    /// </summary>
    public class ECDTMEntityBinder
        {
        #region STATIC

        private const string CLASS_DTMEntity = "DTMEntity"; // EC Binding

        private static ModelLightweightClass m_class;

        /// <summary>
        /// Returns the schema class.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The class is configured only once: the first read runs every registration below,
                // and later reads return the cached class.
                if (null == m_class)
                    {
                    // The class derives from the surface entity class, and
                    // DTMEntity.CreateDTMEntity is passed as the factory for new instances.
                    m_class = ModelLightweightClass.Create<DTMEntity>(CLASS_DTMEntity, ECClassBinder<ECSurfaceEntityBinder>.Class, DTMEntity.CreateDTMEntity);
                    ECHelpers.SetClassCanBeNative(m_class);

                    // The dirty-checking trio is GetSnapShot to capture state, CopyContent to copy
                    // between objects, and Dispose to release an entity.
                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);

                    // Building the delegates explicitly here is the same as the method-group form
                    // used for the holder and persistence delegates below.
                    var setListHandler = new SetObjectListDelegate(SetObjectListHandler);
                    var getListHandler = new GetObjectListDelegate(GetObjectListHandler);
                    m_class.SetObjectListDelegates(setListHandler, getListHandler);
                    
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    
                    // SetPersistentProxy restores an entity from a bag, and GetProxyForPersistence
                    // produces a bag from an entity.
                    m_class.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);

                    // Registers DTMDataProxy so that the DTMElement behind an entity can be read
                    // or replaced as extended data of that type.
                    m_class.SetExtendedData<DTMElement>(new DTMDataProxy());
                    }
                return m_class;
                }
            }

        private static ObjectSnapShot GetSnapShot(object obj)
            {
            return new SnapShot((DTMEntity)obj);
            }

        // Custom class for accessing extended data of a DTM entity.
        private class DTMDataProxy : ObjectExtendedDataProvider<DTMElement>
            {
            /// <summary>
            /// Returns the entity's Surface. An object that is not a DTMEntity gives null instead
            /// of throwing.
            /// </summary>
            protected override DTMElement _GetExtendedData(object obj)
                {
                var ent = obj as DTMEntity;
                if (null != ent)
                    {
                    return ent.Surface;                    
                    }
                return null;
                }
            /// <summary>
            /// Replaces the entity's geometry with the given element through AssignGeometry. An
            /// object that is not a DTMEntity is left untouched.
            /// </summary>
            protected override void _SetExtendedData(object obj, DTMElement el)
                {
                var ent = obj as DTMEntity;
                if (null != ent)
                    {
                    ent.AssignGeometry(el);
                    }
                }
            }

        /// <summary>
        /// Extends the geometric entity snapshot with one extra value, the last-modified time,
        /// which is the only DTM-specific state it compares.
        /// </summary>
        private class SnapShot : ECGeometricEntityBinder.SnapShot
            {
            private readonly DateTime m_lastModifedTime;

            public SnapShot(DTMEntity ent)
                : base(ent)
                {                
                m_lastModifedTime = ent.LastModifiedTime;
                }

            /// <summary>
            /// A difference found by the base class is returned first. Only when the base finds
            /// none is the time compared. For example, a snapshot taken at time T reports a change
            /// once LastModifiedTime no longer equals T, in either direction.
            /// </summary>
            public override bool IsDifferent(object obj)
                {
                if (base.IsDifferent(obj))
                    {
                    return true;
                    }

                // The cast is direct, so an object of another type throws InvalidCastException
                // here.
                var ent = (DTMEntity)obj;
                return m_lastModifedTime != ent.LastModifiedTime;
                }

            /// <summary>
            /// Restores only the base state; the stored modification time is not written back to
            /// the entity.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
                {
                base.RestoreObjectFrom(obj);
                }
            }

        private static void CopyContent(object targetObject, object sourceObject)
            {
            }

        /// <summary>
        /// Forwards to the entity's own Dispose. The direct cast means only a DTMEntity is
        /// accepted.
        /// </summary>
        private static void Dispose(object obj)
            {
            ((DTMEntity)obj).Dispose();
            }

        /// <summary>
        /// Handles only forward-direction relationships. DTMEntity__DTMUserTag sets the user tag
        /// list and DTMEntity__DTMEntitySource sets the source list. Any other name, or the
        /// backward direction, changes nothing.
        /// </summary>
        private static void SetObjectListHandler(object instance, DirectedRelationship relation, IList list)
            {
            var ent = instance as DTMEntity;
            if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                {
                if (relation.RelationshipClass.Name == "DTMEntity__DTMUserTag")
                    {
                    ent.UserTagList = list;
                    }
                else if (relation.RelationshipClass.Name == "DTMEntity__DTMEntitySource")
                    {
                    ent.DTMEntitySourceList = list;
                    }
                }
            }

        /// <summary>
        /// Applies the same direction and name tests as SetObjectListHandler and returns the
        /// matching list, or null in every other case.
        /// </summary>
        private static IList GetObjectListHandler(object instance, DirectedRelationship relation)
            {
            var ent = instance as DTMEntity;
            if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                {
                if (relation.RelationshipClass.Name == "DTMEntity__DTMUserTag")
                    {
                    return ent.UserTagList;
                    }
                else if (relation.RelationshipClass.Name == "DTMEntity__DTMEntitySource")
                    {
                    return ent.DTMEntitySourceList;
                    }
                }
            return null;
            }

        /// <summary>
        /// Only ThreeDSpace__DTMEntity maps to a holder, ThreeDSpaceHolder. Unlike the list
        /// handlers, the direction is not checked.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder rslt = null;
            if (relation.RelationshipClass.Name == "ThreeDSpace__DTMEntity")
                {
                return ((DTMEntity)instance).ThreeDSpaceHolder;
                }
            return rslt;
            }

        /// <summary>
        /// Assigns ThreeDSpaceHolder for ThreeDSpace__DTMEntity and ignores every other
        /// relationship.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (relation.RelationshipClass.Name == "ThreeDSpace__DTMEntity")
                {
                ((DTMEntity)instance).ThreeDSpaceHolder = holder;
                }
            }       

        /// <summary>
        /// A bag that is not a DTMEntityPersistenceBag is ignored entirely.
        /// </summary>
        private static void SetPersistentProxy(object obj, PersistenceBag bag)
            {
            var b = bag as DTMEntityPersistenceBag;
            if (null != b)
                {
                var ent = (DTMEntity)obj;
                
                // The MS name and then the geometry proxy are set directly on the entity before
                // the bag's AssignTo runs.
                ent.SetMSName(b.MSName);
                
                ent.AssignGeometryProxy(b.DTMElementProxy);

                b.AssignTo(ent);
                }
            }

        /// <summary>
        /// Uses the internal constructor, so the bag also records the entity's Name along with the
        /// base data, MS name and geometry proxy.
        /// </summary>
        private static PersistenceBag GetProxyForPersistence(object obj)
            {
            return new DTMEntityPersistenceBag((DTMEntity)obj);
            }

        /// <summary>
        /// Supplies data used to persist a <see cref="DTMEntity"/> within an EC store.
        /// </summary>
        public class DTMEntityPersistenceBag : ECGeometricEntityBinder.GeometricEntityPersistenceBag
            {
            /// <summary>
            /// These are the values a bag carries beyond the base bag: the DTM's MS name, the
            /// entity name and the geometry proxy, all fixed at construction.
            /// </summary>
            private readonly string m_MSName;
            private readonly string m_name;
            private readonly DTMElementProxy m_proxy;

            /// <summary>
            /// Initializes a new instance of the <see cref="DTMEntityPersistenceBag"/> class.
            /// </summary>
            /// <param name="requiresCivilHandler">Indicates whether the bag requires the civil entity handler for proper reconstitution.</param>
            /// <param name="id">Supplies a sync id used to identify the object.</param>
            /// <param name="customProperties">Supplies an interface containing data provided by clients.</param>
            /// <param name="date">Supplies the date the object was last modified.</param>
            /// <param name="msName">Supplies the ms name of the underyling DTM.</param>
            /// <param name="proxy">Supplies the underlying DTM geometry of the entity.</param>            
            public DTMEntityPersistenceBag(
                bool requiresCivilHandler,
                SyncId id,
                CustomPropertiesProxy customProperties,
                double date,
                string msName,
                DTMElementProxy proxy)
                : base(requiresCivilHandler, id, customProperties)
                {
                m_MSName = msName;
                m_proxy = proxy;                
                }

            /// <summary>
            /// Copies the base entity data first through the base constructor, then MSName,
            /// DTMElementProxy and Name from the live entity.
            /// </summary>
            internal DTMEntityPersistenceBag(DTMEntity ent)
                : base(ent)
                {
                m_MSName = ent.MSName;
                m_proxy = ent.DTMElementProxy;
                m_name = ent.Name;
                }

            /// <summary>
            /// Gets the MS name of the underlying DTM.
            /// </summary>
            public string MSName
                {
                get
                    {
                    return m_MSName;
                    }
                }

            /// <summary>
            /// Gets the name of the entity.
            /// </summary>
            public string Name
                {
                get
                    {
                    return m_name;
                    }
                }

            /// <summary>
            /// Gets the DTM geometry of the entity.
            /// </summary>
            public DTMElementProxy DTMElementProxy
                {
                get
                    {
                    return m_proxy;
                    }
                }
            }

        #endregion
        }

    }
