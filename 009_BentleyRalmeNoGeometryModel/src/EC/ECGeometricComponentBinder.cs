/*
 * Binds the GeometricComponent model type to an EC lightweight class. It registers an abstract
 * class under the component class, with UnknownSubstitute.Create as the instance factory, and adds
 * one binary SyncId property whose get and set delegates are chosen by the PropertyIndex stored as
 * property data. Relationship access is routed by relationship class name, and for nesting also by
 * direction, to holder and list properties on the instance. Persistence delegates capture an
 * instance into a GeometricComponentPersistenceBag and pass restoring on to the featurized-entity
 * binder. All delegates are static and receive the instance as object, so the binder keeps no
 * per-instance state.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Solver;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    #region ECGeometricComponentBinder
    public class ECGeometricComponentBinder : ECClassBinder<ECGeometricComponentBinder>
    {
        #region Fields

        /// <summary>
        /// Name returned by ClassName, the name under which this binder registers its lightweight
        /// class.
        /// </summary>
        private const string CLASS_GeometricComponent = "GeometricComponent";

        /// <summary>
        /// Name of the binary property added in SetupClass; it is paired there with
        /// PropertyIndex.SyncId, which comes back to the binary delegates as propertyData.
        /// </summary>
        private const string PROP_GeometricComponent_SyncId = "GeometricComponent_SyncId";

        #endregion

        #region ECClassBinder

        protected override string ClassName
        {
            get { return CLASS_GeometricComponent; }
        }

        protected override void DoCreateClass()
        {
            // Registers the abstract EC class as a child of the class exposed by
            // ECComponentBinder, supplying UnknownSubstitute.Create as the factory that builds
            // concrete instances.
            CreateAbstractClass<GeometricComponent, UnknownSubstitute>(ECComponentBinder.Class, UnknownSubstitute.Create);
        }

        protected override void SetupClass(ModelLightweightClass lwClass)
        {
            // SetupClass requires a class object to populate; every property and delegate below is
            // attached to lwClass.
            Debug.Assert(null != lwClass);

            // Binary type
            LightweightBinaryType.ValueDelegate getBinaryValue = GetBinaryDelegate;
            LightweightBinaryType.SetDelegate setBinaryValue = SetBinaryDelegate;

            // A single binary type serves every binary property of this class; the delegates tell
            // properties apart only by the PropertyIndex carried as property data.
            LightweightBinaryType binaryType = new LightweightBinaryType(getBinaryValue, setBinaryValue);

            // SyncId
            LightweightProperty property = new LightweightProperty(PROP_GeometricComponent_SyncId, binaryType, PropertyIndex.SyncId);
            lwClass.Add(property);
            ECHelpers.SetPropertyIgnoreInSnapShot(property);
            
            // SetObjectListDelegate (one to many for GeometricComponent__GeometricComponent_Nesting)
            lwClass.SetObjectListDelegates(SetObjectList, GetObjectList);

            // SetObjectHolderDelegate (GeometricComponent__GeometricComponent_Nesting, GeometricSpace__GeometricEntity and the GeometricContainer name set relationships)
            lwClass.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
            // Setup persistence.
            lwClass.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);
        }
        #endregion

        #region Binary handlers for SyncId

        /// <summary>
        /// Reads SyncId by converting the instance's SyncId to bytes. Any other index yields a
        /// one-byte array rather than null, so callers always receive an array. instanceData is
        /// expected to be a GeometricComponent.
        /// </summary>
        private static void GetBinaryDelegate(out byte[] byteArray, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex) propertyData)
            {
                case PropertyIndex.SyncId:
                    byteArray = (instanceData as GeometricComponent).SyncId.ToByteArray();
                    break;

                default:
                    byteArray = new byte[1];
                    break;
            }
        }

        /// <summary>
        /// Builds a new SyncId from the incoming bytes and applies it through SetSyncId. Unknown
        /// indices are ignored, and byteArray is passed by ref but never replaced.
        /// </summary>
        private static void SetBinaryDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, ref byte[] byteArray)
        {
            switch ((PropertyIndex) propertyData)
            {
                case PropertyIndex.SyncId:
                    (instanceData as GeometricComponent).SetSyncId(new SyncId(byteArray));
                    break;
            }
        }
        #endregion

        #region Object and list delegates

        /// <summary>
        /// Maps a relationship to the single-valued holder on the instance by its class name. For
        /// nesting, only the Backward direction has a holder; the Forward side is served as a list
        /// by GetObjectList. For example, a Forward nesting request or an unlisted relationship
        /// name returns null. Every other listed name returns its holder in either direction.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;
            switch (relation.RelationshipClass.Name)
            {
                case "GeometricComponent__GeometricComponent_Nesting":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    {
                        holder = (instance as GeometricComponent).NestingComponentHolder;
                    }
                    break;
                case "GeometricSpace__GeometricEntity":
                    holder = (instance as GeometricComponent).GeometricSpaceHolder;
                    break;
                case "GeometricContainer__GeometricComponentNameSet":
                    holder = (instance as GeometricComponent).GeometricComponentNameSetHolder;
                    break;
                case "GeometricContainer__PointEntityNameSet":
                    holder = (instance as GeometricComponent).PointEntityNameSetHolder;
                    break;
                case "GeometricContainer__LinearEntityNameSet":
                    holder = (instance as GeometricComponent).LinearEntityNameSetHolder;
                    break;
                case "GeometricContainer__SurfaceEntityNameSet":
                    holder = (instance as GeometricComponent).SurfaceEntityNameSetHolder;
                    break;
                case "GeometricContainer__SolidEntityNameSet":
                    holder = (instance as GeometricComponent).SolidEntityNameSetHolder;
                    break;
                case "GeometricContainer__FeaturizedEntityNameSet":
                    holder = (instance as GeometricComponent).FeaturizedEntityNameSetHolder;
                    break;
            }
            return holder;
        }

        /// <summary>
        /// Mirror of GetObjectHolder. Unmatched names, and Forward nesting, are silently ignored,
        /// so the two switches must list the same cases to keep reads and writes symmetric.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "GeometricComponent__GeometricComponent_Nesting":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    {
                        (instance as GeometricComponent).NestingComponentHolder = holder;
                    }
                    break;
                case "GeometricSpace__GeometricEntity":
                    (instance as GeometricComponent).GeometricSpaceHolder = holder;
                    break;
                case "GeometricContainer__GeometricComponentNameSet":
                    (instance as GeometricComponent).GeometricComponentNameSetHolder = holder;
                    break;
                case "GeometricContainer__PointEntityNameSet":
                    (instance as GeometricComponent).PointEntityNameSetHolder = holder;
                    break;
                case "GeometricContainer__LinearEntityNameSet":
                    (instance as GeometricComponent).LinearEntityNameSetHolder = holder;
                    break;
                case "GeometricContainer__SurfaceEntityNameSet":
                    (instance as GeometricComponent).SurfaceEntityNameSetHolder = holder;
                    break;
                case "GeometricContainer__SolidEntityNameSet":
                    (instance as GeometricComponent).SolidEntityNameSetHolder = holder;
                    break;
                case "GeometricContainer__FeaturizedEntityNameSet":
                    (instance as GeometricComponent).FeaturizedEntityNameSetHolder = holder;
                    break;
            }
        }

        /// <summary>
        /// Only the Forward side of nesting is list-valued, returning NestedComponentsList. Every
        /// other name or direction yields null.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            IList list = null;
            switch (relation.RelationshipClass.Name)
            {
                case "GeometricComponent__GeometricComponent_Nesting":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        list = (instance as GeometricComponent).NestedComponentsList;
                    }
                    break;
            }
            return list;
        }

        /// <summary>
        /// Stores the list only for Forward nesting and drops it otherwise, matching GetObjectList.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "GeometricComponent__GeometricComponent_Nesting":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                        (instance as GeometricComponent).NestedComponentsList = list;
                    }
                    break;
            }
        }
        #endregion

        #region ECPersistence
        /// <summary>
        /// Restoring from a bag is handled entirely by ECFeaturizedEntityBinder.SetPersistentProxy;
        /// GeometricComponent restores nothing beyond what that binder handles.
        /// </summary>
        private static void SetPersistentProxy(object obj, PersistenceBag proxy)
        {
            ECFeaturizedEntityBinder.SetPersistentProxy(obj, proxy);
        }

        private static PersistenceBag GetProxyForPersistence(object obj)
        {
            // Snapshots the instance's persistable state into a new bag through the bag's entity
            // constructor.
            return new GeometricComponentPersistenceBag(obj as GeometricComponent);
        }

        private enum PropertyIndex
        {
            /// <summary>
            /// The only index here; SetupClass stores it as the SyncId property's data, and both
            /// binary delegates switch on it.
            /// </summary>
            SyncId = 0,
        }
        #endregion

        #region UnknownSubstitute

        /// <summary>
        /// Minimal concrete subclass produced by the factory given to CreateAbstractClass. It
        /// passes false to the base constructor and adds no behaviour.
        /// </summary>
        private sealed class UnknownSubstitute : GeometricComponent
        {
            internal UnknownSubstitute()
                : base(false)
            {
            }

            internal static UnknownSubstitute Create()
            {
                return new UnknownSubstitute();
            }
        }

        /// <summary>
        /// Adds no fields to the featurized-entity bag. One constructor takes explicit values, the
        /// other captures them from an entity, and AssignTo writes them back.
        /// </summary>
        public class GeometricComponentPersistenceBag : ECFeaturizedEntityBinder.FeaturizedEntityPersistenceBag
        {
            public GeometricComponentPersistenceBag(bool requiresCivilHandler, SyncId id, CustomPropertiesProxy customProperties)
                : base(requiresCivilHandler, id, customProperties)
            {
            }

            internal GeometricComponentPersistenceBag(GeometricComponent ent)
                : base(ent)
            {
            }

            public void AssignTo(GeometricComponent ent)
            {
                // Assignment is done entirely by the featurized-entity bag's AssignTo.
                base.AssignTo(ent);
            }
        }
        #endregion
    }
    #endregion
}
