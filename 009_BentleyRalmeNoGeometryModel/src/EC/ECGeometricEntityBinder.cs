/*
 * Binds the abstract GeometricEntity type to a lightweight EC class through ECClassBinder
 * overrides. It adds the GeometryClass, State and IsEmbedded properties, backed by delegates that
 * switch on a PropertyIndex. Three relationship names are routed to holder properties on the
 * entity. A dirty-checking copy delegate carries LastModified between instances. Nested types
 * support that model: UnknownSubstitute is the factory product for the abstract class, SnapShot
 * extends the featurized snapshot with GeometryClass, and GeometricEntityPersistenceBag carries
 * GeometryClass and State to an entity.
 */
using System;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Lightweight = Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Supplies ClassName, DoCreateClass and SetupClass to ECClassBinder, which is parameterized on
    /// this binder type itself.
    /// </summary>
    public class ECGeometricEntityBinder : ECClassBinder<ECGeometricEntityBinder>
        {
        #region Class name: GeometricEntity
        private const string CLASS_GeometricEntity = "GeometricEntity";

        #endregion

        #region Property names: GeometricEntity
        private const string PROP_GeometricEntity_GeometryClass = "GeometryClass";
        private const string PROP_GeometricEntity_State = "State";
        private const string PROP_GeometricEntity_LastModified = "LastModified";
        private const string PROP_GeometricEntity_IsEmbedded = "IsEmbedded";
        #endregion
    
        protected override string ClassName { get { return CLASS_GeometricEntity; } }
        protected override void DoCreateClass ()
            {
            // The class is abstract, with ECFeaturizedEntityBinder.Class as its parent;
            // UnknownSubstitute.Create is passed as the factory.
            CreateAbstractClass<GeometricEntity, UnknownSubstitute> (ECFeaturizedEntityBinder.Class, UnknownSubstitute.Create);
            }

        protected override void SetupClass (ModelLightweightClass lwClass)
            {
            // One Int32 type serves both GeometryClass and State, and the delegates separate them
            // by the PropertyIndex given with each property.
            Lightweight.LightweightInt32Type int32Type = new Lightweight.LightweightInt32Type (GetInt32Delegate, SetInt32Delegate);

            Lightweight.LightweightProperty lwProp = new Lightweight.LightweightProperty (PROP_GeometricEntity_GeometryClass, int32Type, PropertyIndex.GeometryClass);
            // GeometryClass is flagged through ECHelpers to be ignored in snapshots; the nested
            // SnapShot class compares and restores it itself.
            ECHelpers.SetPropertyIgnoreInSnapShot (lwProp);
            lwClass.Add (lwProp);

            lwProp = new Lightweight.LightweightProperty (PROP_GeometricEntity_State, int32Type, PropertyIndex.State);
            lwClass.Add (lwProp);

            Lightweight.LightweightBooleanType.ValueDelegate getBool = new Lightweight.LightweightBooleanType.ValueDelegate (GetBoolDelegate);
            Lightweight.LightweightBooleanType.SetDelegate   setBool = new Lightweight.LightweightBooleanType.SetDelegate (SetBoolDelegate);
            Lightweight.LightweightBooleanType lwtBool = new Lightweight.LightweightBooleanType (getBool, setBool);

            lwProp = new Lightweight.LightweightProperty (PROP_GeometricEntity_IsEmbedded, lwtBool, PropertyIndex.IsEmbedded);
            lwClass.Add (lwProp);

            // Holder delegates route relationships by name; see GetObjectHolder below.
            lwClass.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
            // Only the second dirty-checking delegate is given, and it is CopyContent;
            // LastModified moves between instances there rather than as a registered property.
            lwClass.SetDirtyCheckingDelegates (null, CopyContent);
            }
        /// <summary>
        /// Switches on the relationship name alone, with no direction test; any name other than the
        /// three cases returns null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {        
            IObjectHolder val = null;
            switch(relation.RelationshipClass.Name)
                {
                // The "_Explicit" relationship uses FakeGeometricSpaceHolder, which is separate
                // from the GeometricSpaceHolder used by the plain relationship.
                case "GeometricSpace__GeometricEntity_Explicit":
                    return ((GeometricEntity) instance).FakeGeometricSpaceHolder;
                case "GeometricSpace__GeometricEntity":
                    return ((GeometricEntity) instance).GeometricSpaceHolder;
                case "GeometricEntity__ObjectStatus":
                    return ((GeometricEntity) instance).ObjectStatusHolder;
                }
            return val;
            }
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {        
            // Uses the same three names as GetObjectHolder, so each relationship reads and writes
            // one holder; other names are ignored.
            switch(relation.RelationshipClass.Name)
                {
                case "GeometricSpace__GeometricEntity_Explicit":
                    ((GeometricEntity) instance).FakeGeometricSpaceHolder = holder;
                    break;
                case "GeometricSpace__GeometricEntity":
                    ((GeometricEntity) instance).GeometricSpaceHolder = holder;
                    break;
                case "GeometricEntity__ObjectStatus":
                    ((GeometricEntity) instance).ObjectStatusHolder = holder;
                    break;
                }
            }        
        /// <summary>
        /// Numbering starts at 1, so GeometryClass is 1, State is 2, LastModified is 3 and
        /// IsEmbedded is 4.
        /// </summary>
        private enum PropertyIndex { GeometryClass = 1, State, LastModified, IsEmbedded}

        /// <summary>
        /// Enum values come back as their integer values; IsEmbedded, LastModified and unknown
        /// indices return 0.
        /// </summary>
        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
             {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.GeometryClass:
                    return (int) (instanceData as GeometricEntity).GeometryClass;
                case PropertyIndex.State:
                    return (int) (instanceData as GeometricEntity).State;
                default:
                    return 0;
                }
             }

        /// <summary>
        /// The integer is cast straight to the enum type, and C# enum casts do not check range, so
        /// any value is stored as given.
        /// </summary>
        private static void SetInt32Delegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
            {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.GeometryClass:
                    (instanceData as GeometricEntity).GeometryClass = (GeometryClass) value;
                    break;
                case PropertyIndex.State:
                    (instanceData as GeometricEntity).State = (State) value;
                    break;
                default:
                    break;
                }
            }

        /// <summary>
        /// Only IsEmbedded is handled, written to IsEmbeddedValue; other indices are ignored.
        /// </summary>
        private static void SetBoolDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
            {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.IsEmbedded:
                    (instanceData as GeometricEntity).IsEmbeddedValue = value;
                    break;
                }
            }

        /// <summary>
        /// Returns false for every index other than IsEmbedded.
        /// </summary>
        private static bool GetBoolDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            switch ((PropertyIndex) propertyData)
                {
                case PropertyIndex.IsEmbedded:
                    return (instanceData as GeometricEntity).IsEmbeddedValue;
                default:
                    return false;
                }
            }

        /// <summary>
        /// Copies only LastModified from source to target, through SetLastModified rather than a
        /// property setter.
        /// </summary>
        private static void CopyContent (object targetObject, object sourceObject)
            {
            var lastModified = ((GeometricEntity) sourceObject).LastModified;

            ((GeometricEntity) targetObject).SetLastModified (lastModified);
            }

        /// <summary>
        /// Minimal concrete GeometricEntity used as the factory product for the abstract class: it
        /// has no feature definition type, and Transform leaves it unchanged.
        /// </summary>
        private sealed class UnknownSubstitute : GeometricEntity
            {
            internal UnknownSubstitute () : base (false) {}

            public override Type ApplicationFeatureDefinitionType { get { return null; } }
            public override void Transform (DTransform3d transform) { }

            internal static UnknownSubstitute Create ()
                {
                return new UnknownSubstitute ();
                }
            }

        /// <summary>
        /// Extends the featurized entity snapshot by capturing GeometryClass when the snapshot is
        /// taken; "new" hides the inherited nested SnapShot name.
        /// </summary>
        internal abstract new class SnapShot : ECFeaturizedEntityBinder.SnapShot
            {
            readonly GeometryClass m_geometryClass;

            public SnapShot (GeometricEntity ent) : base (ent)
                {
                m_geometryClass  = ent.GeometryClass;
                }

            /// <summary>
            /// GeometryClass is compared here, so a change to it alone counts as a difference.
            /// </summary>
            public override bool IsDifferent (object obj)
                {
                // Base differences are checked first and short-circuit, so the GeometryClass
                // comparison runs only when the base finds no change.
                if (base.IsDifferent (obj))
                    return true;

                return ((GeometricEntity) obj).GeometryClass != m_geometryClass;
                }

            /// <summary>
            /// Follows the same rule for presentation synchronization: the base test runs first,
            /// then GeometryClass is compared with the captured value.
            /// </summary>
            public override bool IsDifferentForPresentationSynchronization (object obj)
                {
                if (base.IsDifferentForPresentationSynchronization (obj))
                    return true;

                var dObj = (GeometricEntity) obj;

                return dObj.GeometryClass != m_geometryClass;
                }

            /// <summary>
            /// The base restores its own state first, and then the captured GeometryClass is
            /// written back onto the object.
            /// </summary>
            public override void RestoreObjectFrom (object obj)
                {
                base.RestoreObjectFrom (obj);
                var gSnapShot = this;
                var dObj      = (GeometricEntity) obj;
                dObj.GeometryClass = gSnapShot.m_geometryClass;
                }
            }

        /// <summary>
        /// Carries GeometryClass and State alongside the featurized entity data.
        /// </summary>
        public class GeometricEntityPersistenceBag : ECFeaturizedEntityBinder.FeaturizedEntityPersistenceBag
            {
            GeometryClass m_geometryClass;
            State m_state;

            /// <summary>
            /// The public constructor leaves GeometryClass and State at their enum defaults, the
            /// value 0.
            /// </summary>
            public GeometricEntityPersistenceBag (bool requiresCivilHandler, SyncId id, CustomPropertiesProxy customProperties)
                : base (requiresCivilHandler, id, customProperties)
                {}

            /// <summary>
            /// Captures GeometryClass and State from an existing entity.
            /// </summary>
            internal GeometricEntityPersistenceBag (GeometricEntity ent) : base (ent)
                {
                m_geometryClass = ent.GeometryClass;
                m_state = ent.State;
                }

            public GeometryClass GeometryClass { get { return m_geometryClass; } }
            public State State                 { get { return m_state; }         }
            /// <summary>
            /// Exposes m_customProperties, a field inherited from the base bag.
            /// </summary>
            public CustomPropertiesProxy CustomProperties { get { return m_customProperties; } }

            /// <summary>
            /// After the base assigns, GeometryClass and State are written from the bag to the entity.
            /// </summary>
            public void AssignTo (GeometricEntity ent)
                {
                base.AssignTo (ent);

                // Runs after base.AssignTo, so the bag's GeometryClass and State end up on the
                // entity even if the base also writes them.
                ent.GeometryClass = m_geometryClass;
                ent.State = m_state;
                }
            }
        }
    }
