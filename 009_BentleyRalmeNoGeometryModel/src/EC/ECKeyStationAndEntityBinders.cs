/*
 * Registers ECObjects lightweight class descriptions for several geometry-model entity types. It
 * also supplies the static callbacks that let ECObjects read properties, follow relationships,
 * track changes and persist instances. Each binder builds its ModelLightweightClass lazily in its
 * Class getter, naming another binder's Class as the parent argument, and then attaches delegates
 * for object lists, object holders, snapshots, content copy, disposal and persistence bags. Change
 * tracking runs through snapshot objects: GetSnapShot captures counters and geometry state,
 * IsDifferent compares them with the live entity, and RestoreObjectFrom writes them back. Key
 * station lists and points are tied by the relationship KeyStationList__KeyStationPoint, seen as a
 * list from the list side and as a holder from the point side.
 */
namespace Bentley.RalmeNo.GeometryModel.EC
{
    using System.Collections;

    /// <summary>
    /// Exposes a CadState KeyStationList to ECObjects.
    /// </summary>
    public class ECKeyStationListBinder
        {
        /// <summary>
        /// Cached class description, built by the Class getter on first access and returned as is
        /// on later calls; it is static, so every KeyStationListEntity shares one description.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        /// <summary>
        /// EC class name under which KeyStationListEntity is registered.
        /// </summary>
        private const string CLASS_KeyStationList = "KeyStationListEntity";

        /// <summary>
        /// Private constructor: the binder offers only static members and is not meant to be
        /// instantiated.
        /// </summary>
        private ECKeyStationListBinder ()
            {
            }
        
        /// <summary>
        /// Class for the CadState object.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class 
            {
            get 
                {
                if (null == m_class)
                    {
                    // Creates the description under "KeyStationListEntity", with the Class of
                    // ECNamedEntityEmbeddedBinder as the parent argument and
                    // KeyStationListEntity.Create as the factory; that parent Class is evaluated
                    // before this call completes.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<KeyStationListEntity> (CLASS_KeyStationList, Bentley.RalmeNo.Objects.ECClassBinder<Bentley.RalmeNo.Model.EC.ECNamedEntityEmbeddedBinder>.Class, KeyStationListEntity.Create);

                    // The setter is passed first and the getter second; both recognise only the
                    // forward direction of KeyStationList__KeyStationPoint.
                    m_class.SetObjectListDelegates (SetObjectList, GetObjectList);
                    // Dirty checking for lists relies on SnapShot, which tracks TouchCount alone;
                    // CopyContent and Dispose are the copy and release hooks for this type.
                    m_class.SetDirtyCheckingDelegates (GetSnapShot, CopyContent, Dispose);
                    
                    }
                return m_class;
                }
            }


        /// <summary>
        /// Returns the entity's KeyStationPointList when navigating from the list to its points;
        /// returns null for any other relationship, for the reverse direction, or when the instance
        /// is not a KeyStationListEntity.
        /// </summary>
        private static IList GetObjectList (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
            {
            IList list = null;
            KeyStationListEntity entity = instance as KeyStationListEntity;
            if (null != entity)
                {
                // Both the relationship name and the Forward direction must match; the point
                // binder serves the Reverse direction of the same relationship through
                // ParentHolder, so a rename must change every copy of this string.
                if (relation.RelationshipClass.Name == "KeyStationList__KeyStationPoint" && Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward == relation.RelatedDirection)
                    {
                    list = entity.KeyStationPointList;
                    }
                }
            return list;
            }


        /// <summary>
        /// Mirror of GetObjectList: assigns the given list to the entity only for the forward
        /// KeyStationList__KeyStationPoint relationship and ignores every other combination without
        /// error.
        /// </summary>
        private static void SetObjectList (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IList list)
            {
            KeyStationListEntity entity = instance as KeyStationListEntity;
            if (null != entity)
                {
                if (relation.RelationshipClass.Name == "KeyStationList__KeyStationPoint" && Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward == relation.RelatedDirection)
                    {
                    entity.KeyStationPointList = list;
                    }
                }
            }
        
          
        /// <summary>
        /// Remembers relevant parts of the given CadState that can be used later to check for dirty-ness.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ObjectSnapShot GetSnapShot (object obj)
            {
            // Direct cast: passing anything other than a KeyStationListEntity throws
            // InvalidCastException.
            return new SnapShot ((KeyStationListEntity)obj);
            }
        
        
        /// <summary>
        /// Copies state from one CadState to the other. 
        /// Should copy everything that is not necessarily reconstructed later on.
        /// </summary>
        private static void CopyContent (object targetObject, object sourceObject)
            {
            }


        private static void Dispose(object obj)
            {
            }

        
        /// <summary>
        /// Captures only TouchCount, so IsDifferent reports a change only when that counter differs
        /// from the captured value; an edit that leaves TouchCount unchanged is not seen as dirty.
        /// </summary>
        private class SnapShot : Bentley.RalmeNo.Objects.ObjectSnapShot
            {
            private int m_touchCount;
            public SnapShot (KeyStationListEntity ent)
                {
                m_touchCount = ent.TouchCount;
                }
            
            public override bool IsDifferent (object obj)
                {
                KeyStationListEntity ent = (KeyStationListEntity)obj;
                // Example: captured count 5 and entity now at 6 gives true; entity still at 5
                // gives false.
                return !(m_touchCount == ent.TouchCount);
                }
            
            public override void RestoreObjectFrom (object obj)
                {
                KeyStationListEntity ent = (KeyStationListEntity)obj;
                // Restoring writes back only the counter; other list state is not reverted here.
                ent.TouchCount = m_touchCount;
                }
            }
        
        }
}
namespace Bentley.RalmeNo.GeometryModel.EC
{

    /// <summary>
    /// Exposes a CadState KeyStationListNameSet to ECObjects.
    /// </summary>
    public class ECKeyStationListNameSetBinder
        {
        /// <summary>
        /// Cached description for KeyStationListNameSet, created once by the Class getter and
        /// shared by all instances.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        private const string CLASS_KeyStationListNameSet = "KeyStationListNameSet";

        private ECKeyStationListNameSetBinder()
            {
            }

        /// <summary>
        /// Class for the CadState object.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Registered under "KeyStationListNameSet" with
                    // ECNamedEntitySetEmbeddingBinder's class as parent and
                    // KeyStationListNameSet.Create as factory; no further delegates are attached
                    // here.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<KeyStationListNameSet>(CLASS_KeyStationListNameSet, Bentley.RalmeNo.Objects.ECClassBinder<Bentley.RalmeNo.Model.EC.ECNamedEntitySetEmbeddingBinder>.Class, KeyStationListNameSet.Create);
                    }

                return m_class;
                }
            }

        }
}
namespace Bentley.RalmeNo.GeometryModel.EC
{

    /// <summary>
    /// Exposes a CadState KeyStationListRule to ECObjects.
    /// </summary>
    public class ECKeyStationListRuleBinder
        {
        /// <summary>
        /// Cached description for KeyStationListRule, created once by the Class getter and shared
        /// by all instances.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        private const string CLASS_KeyStationListRule = "KeyStationListRule";

        private ECKeyStationListRuleBinder ()
            {
            }
        
        /// <summary>
        /// Class for the CadState object.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class 
            {
            get 
                {
                if (null == m_class)
                    {
                    // Registered under "KeyStationListRule" with ECEnhancedRuleBinder's class as
                    // parent and KeyStationListRule.Create as factory; no further delegates are
                    // attached here.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<KeyStationListRule> (CLASS_KeyStationListRule, Bentley.RalmeNo.Objects.ECClassBinder<Bentley.RalmeNo.Model.EC.ECEnhancedRuleBinder>.Class, KeyStationListRule.Create);
                    }
                return m_class;
                }
            }
        }
}
namespace Bentley.RalmeNo.GeometryModel.EC
{

    /// <summary>
    /// Exposes a CadState KeyStationPoint to ECObjects.
    /// </summary>
    public class ECKeyStationPointBinder
        {
        /// <summary>
        /// Cached description for KeyStationPoint, built on first access of Class together with its
        /// four properties.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        private const string CLASS_KeyStationPoint = "KeyStationPoint";

        // properties
        private const string PROP_Method = "Method";
        /// <summary>
        /// EC property names differ from the entity members: this one maps to PointXorStation and
        /// the next to PointYorOffset.
        /// </summary>
        private const string PROP_PointValueX = "PointValueXorStation";
        private const string PROP_PointValueY = "PointValueYorOffset";
        private const string PROP_Description = "Description";

        /// <summary>
        /// Each enum value is stored as the property data of its LightweightProperty and comes back
        /// to the delegates as propertyData, which cast it to PropertyIndex to choose the member to
        /// read or write.
        /// </summary>
        private enum PropertyIndex
            {
            Method,
            X,
            Y,
            Description,
            }

        private ECKeyStationPointBinder ()
            {
            }
        
        /// <summary>
        /// Class for the CadState object.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class 
            {
            get 
                {
                if (null == m_class)
                    {
                    // Parent argument is the class from ECEntityBinder; KeyStationPoint.Create is
                    // the factory.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<KeyStationPoint> (CLASS_KeyStationPoint, Bentley.RalmeNo.Objects.ECClassBinder<Bentley.RalmeNo.Model.EC.ECEntityBinder>.Class, KeyStationPoint.Create);

                    m_class.SetDirtyCheckingDelegates (GetSnapShot, CopyContent, Dispose);

                    // One type object per value kind; every property of that kind goes through the
                    // same get/set pair, which tells properties apart only by PropertyIndex.
                    Bentley.ECObjects.Lightweight.LightweightDoubleType doubleType = new Bentley.ECObjects.Lightweight.LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate);
                    Bentley.RalmeNo.Objects.LightweightOptionType optionType = new Bentley.RalmeNo.Objects.LightweightOptionType (GetOptionDelegate, SetOptionDelegate);
                    Bentley.ECObjects.Lightweight.LightweightStringType stringType = new Bentley.ECObjects.Lightweight.LightweightStringType (GetStringDelegate, SetStringDelegate);

                    // Method uses the option type, X and Y share the double type, and Description
                    // uses the string type; each property's PropertyIndex must match the case its
                    // delegates handle.
                    m_class.Add (new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_Method, optionType, PropertyIndex.Method));
                    m_class.Add (new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_PointValueX, doubleType, PropertyIndex.X));
                    m_class.Add (new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_PointValueY, doubleType, PropertyIndex.Y));
                    m_class.Add (new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_Description, stringType, PropertyIndex.Description));

                    // Holder delegates let a point reach its parent list through the Reverse
                    // direction of KeyStationList__KeyStationPoint.
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                    
                    }
                return m_class;
                }
            }

        // lightweight support

        // double handling
        private static double GetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            // Example: propertyData holding PropertyIndex.Y returns PointYorOffset; an index that
            // is neither X nor Y, such as Method, yields 0.0.
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.X:
                    return (instanceData as KeyStationPoint).PointXorStation;
                case PropertyIndex.Y:
                    return (instanceData as KeyStationPoint).PointYorOffset;
                default:
                    return 0.0;
                }
            }

        /// <summary>
        /// Writes X or Y by index; any other index leaves the point unchanged.
        /// </summary>
        private static void SetDoubleDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, double value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            switch (index)
                {
                case PropertyIndex.X:
                    (instanceData as KeyStationPoint).PointXorStation = value;
                    break;
                case PropertyIndex.Y:
                    (instanceData as KeyStationPoint).PointYorOffset = value;
                    break;
                }
            }

        // option handling
        public static void GetOptionDelegate (out Bentley.RalmeNo.Objects.OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
            {
            // The out parameter must be assigned on every path, so it starts as null and stays
            // null when the instance is not a KeyStationPoint or the index is not Method.
            optionEntryHandle = null;
            KeyStationPoint parentEnt = instanceData as KeyStationPoint;
            PropertyIndex index = (PropertyIndex)propertyData;
            if (null != parentEnt)
                {
                switch (index)
                    {
                    case PropertyIndex.Method:
                        {
                        // The method is held as an OptionEntry of KeyStationMethod; ECObjects
                        // receives its handle, not the enum value.
                        Bentley.RalmeNo.Objects.OptionEntry<KeyStationPoint.KeyStationMethod> entry = parentEnt.MethodEntry;
                        optionEntryHandle = entry.OptionEntryHandle;
                        break;
                        }
                    }
                }
            }
        public static void SetOptionDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, Bentley.RalmeNo.Objects.OptionEntryHandle value)
            {
            KeyStationPoint parentEnt = instanceData as KeyStationPoint;
            PropertyIndex index = (PropertyIndex)propertyData;
            if (null != parentEnt)
                {
                switch (index)
                    {
                    case PropertyIndex.Method:
                        // The incoming handle is wrapped in a new OptionEntry and assigned to
                        // MethodEntry; other indices and non-KeyStationPoint instances are
                        // ignored.
                        parentEnt.MethodEntry = new Bentley.RalmeNo.Objects.OptionEntry<KeyStationPoint.KeyStationMethod>(value);
                        break;
                    }
                }
            }


        // string handling
        private static string GetStringDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
            {
            // A non-KeyStationPoint instance or any index other than Description yields
            // string.Empty.
            if (instanceData as KeyStationPoint == null) return string.Empty;

            PropertyIndex index = (PropertyIndex)propertyData;
            if (PropertyIndex.Description == index)
                return (instanceData as KeyStationPoint).Description;

            return string.Empty;
            }

        private static void SetStringDelegate (object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, string value)
            {
            PropertyIndex index = (PropertyIndex)propertyData;
            // Description is the only property written as a string; other indices are ignored.
            if (PropertyIndex.Description == index)
                (instanceData as KeyStationPoint).Description = value;
            }


        // relationships
        private static Bentley.RalmeNo.Objects.IObjectHolder GetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
            {
            // Returns ParentHolder only when navigating from a point to its list, meaning the
            // Reverse direction of KeyStationList__KeyStationPoint; returns null for every other
            // case.
            KeyStationPoint point = instance as KeyStationPoint;
            if (null != point)
                {
                if (relation.RelationshipClass.Name == "KeyStationList__KeyStationPoint" && Bentley.ECObjects.Schema.RelatedInstanceDirection.Reverse == relation.RelatedDirection)
                    {
                    return point.ParentHolder;
                    }
                }
            return null;
            }

        private static void SetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, Bentley.RalmeNo.Objects.IObjectHolder holder)
            {
            KeyStationPoint point = instance as KeyStationPoint;
            if (null != point)
                {
                if (relation.RelationshipClass.Name == "KeyStationList__KeyStationPoint" && Bentley.ECObjects.Schema.RelatedInstanceDirection.Reverse == relation.RelatedDirection)
                    {
                    // Keeps the holder passed in by ECObjects so the point can later hand it back
                    // from GetObjectHolder; other relationships and directions are ignored.
                    point.ParentHolder = holder;
                    }
                }
            }



        /// <summary>
        /// Remembers relevant parts of the given CadState that can be used later to check for dirty-ness.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ObjectSnapShot GetSnapShot (object obj)
            {
            // Direct cast: anything other than a KeyStationPoint throws InvalidCastException.
            return new SnapShot ((KeyStationPoint)obj);
            }
        
        
        /// <summary>
        /// Copies state from one CadState to the other. 
        /// Should copy everything that is not necessarily reconstructed later on.
        /// </summary>
        private static void CopyContent (object targetObject, object sourceObject)
            {
            }


        private static void Dispose(object obj)
            {
            }

        
        /// <summary>
        /// Captures TouchCount alone, so a change to X, Y, Method or Description is seen as dirty
        /// only if TouchCount changed with it.
        /// </summary>
        private class SnapShot : Bentley.RalmeNo.Objects.ObjectSnapShot
            {
            private int m_touchCount;
            public SnapShot (KeyStationPoint ent)
                {
                m_touchCount = ent.TouchCount;
                }
            
            public override bool IsDifferent (object obj)
                {
                KeyStationPoint ent = (KeyStationPoint)obj;
                return !(m_touchCount == ent.TouchCount);
                }
            
            public override void RestoreObjectFrom (object obj)
                {
                KeyStationPoint ent = (KeyStationPoint)obj;
                // Restoring resets TouchCount only; the point's values are not rolled back by this
                // snapshot.
                ent.TouchCount = m_touchCount;
                }
            }
        
        }
}
namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Binds GenericGraphicEntity with ECGeometricEntityBinder's class as parent, adding
    /// graphic-aware dirty checking and persistence through GraphicEntityPersistenceBag.
    /// </summary>
    public class ECGenericGraphicEntityBinder
    {
        #region Constants
        private const string CLASS_GraphicEntity = "GenericGraphicEntity";
        #endregion

        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        /// <summary>
        /// Class for the CadState object.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Registered as "GenericGraphicEntity" with GenericGraphicEntity.Create as
                    // factory; the extra false argument selects a Create overload also used by the
                    // parametric cell and cut view binders.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<GenericGraphicEntity>(CLASS_GraphicEntity, Bentley.RalmeNo.Objects.ECClassBinder<ECGeometricEntityBinder>.Class, false, GenericGraphicEntity.Create);
                    Bentley.RalmeNo.Objects.ECHelpers.SetClassCanBeNative(m_class);

                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);
                    // SetPersistentProxy applies a bag to an entity and GetProxyForPersistence
                    // produces one from an entity.
                    m_class.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);
                }
                return m_class;
            }
        }

        private static Bentley.RalmeNo.Objects.ObjectSnapShot GetSnapShot(object obj)
        {
            return new SnapShot(obj as GenericGraphicEntity);
        }
        /// <summary>
        /// Copies graphic state by letting the target's GraphicElementProxy synchronize from the
        /// source's; when the target has no proxy nothing is copied.
        /// </summary>
        private static void CopyContent(object targetObject, object sourceObject)
        {
            GenericGraphicElementProxy sourceGraphic = (sourceObject as GenericGraphicEntity).GraphicElementProxy;
            GenericGraphicElementProxy targetGraphic = (targetObject as GenericGraphicEntity).GraphicElementProxy;

            if (!(targetGraphic is null))
            {
                targetGraphic.Synchronize(sourceGraphic);
            }
        }


        private static void Dispose(object obj)
        {
            (obj as GenericGraphicEntity).Dispose();
        }

        /// <summary>
        /// A bag of any other type is ignored because the as cast yields null. For a
        /// GraphicEntityPersistenceBag the geometry proxy is attached to the entity first, and the
        /// base bag's AssignTo then applies the rest of the bag to it.
        /// </summary>
        private static void SetPersistentProxy(object obj, Bentley.RalmeNo.Objects.PersistenceBag bag)
        {
            GraphicEntityPersistenceBag persistentProxy = bag as GraphicEntityPersistenceBag;
            if (null != persistentProxy)
            {
                GenericGraphicEntity ent = obj as GenericGraphicEntity;

                ent.AssignGeometryProxy(persistentProxy.GraphicElementProxy);

                persistentProxy.AssignTo(ent);
            }
        }

        private static Bentley.RalmeNo.Objects.PersistenceBag GetProxyForPersistence(object obj)
        {
            // The bag captures the entity's current GraphicElementProxy along with whatever the
            // base bag takes from the entity.
            return new GraphicEntityPersistenceBag(obj as GenericGraphicEntity);
        }

        /// <summary>
        /// Extends the geometric entity snapshot with the graphic state, its persistence flag and
        /// two counters; base state is always compared and restored before these fields.
        /// </summary>
        private class SnapShot : ECGeometricEntityBinder.SnapShot
        {
            private Bentley.RalmeNo.Geometry.GenericGeometricElement m_graphic;
            private int m_touchCount;
            private bool m_isPersistent;
            private int m_touchForPersistenceOnlyCount;

            public SnapShot(GenericGraphicEntity ent)
            : base(ent)
            {
                // GetForSnapshot supplies the graphic state kept for later comparison with IsSame
                // and for RestoreFromSnapshot.
                m_graphic = ent.GraphicElementProxy.GetForSnapshot();
                m_isPersistent = ent.GraphicElementProxy.IsPersistent;
                m_touchCount = ent.TouchCount;
                m_touchForPersistenceOnlyCount = ent.TouchForPersistenceOnlyCount;
            }

            /// <summary>
            /// Checks run in order, and the first one that reports a difference decides the result:
            /// base snapshot, then graphic or persistence state, then TouchCount.
            /// </summary>
            public override bool IsDifferent(object obj)
            {
                if (base.IsDifferent(obj))
                {
                    return true;
                }

                bool bDirty = false;

                GenericGraphicEntity ent = obj as GenericGraphicEntity;

                // A snapshot taken while persistent compares only the flag: a proxy that is still
                // persistent counts as unchanged here, and the graphic content is not compared.
                if (m_isPersistent)
                {
                    if (!ent.GraphicElementProxy.IsPersistent)
                        bDirty = true;
                }
                else
                {
                    // When the entity currently has no graphic, no comparison is made and the
                    // result falls through to the TouchCount check.
                    Bentley.RalmeNo.Geometry.GenericGeometricElement graphic = ent.Graphic;
                    if (graphic != null)
                    {
                        if (!bDirty)
                            bDirty = !m_graphic.IsSame(graphic);
                    }
                }
                // Example: captured TouchCount 2 and entity now at 3 makes the entity dirty even
                // when the graphics compare equal.
                if (!bDirty)
                {
                    // Check for those things that cannot / should not be expressed any other way.
                    if (!bDirty)
                        bDirty = !(m_touchCount == ent.TouchCount);
                }

                return bDirty;
            }

            /// <summary>
            /// Besides the base check, this compares only TouchForPersistenceOnlyCount, a counter
            /// IsDifferent ignores. Example: a count captured as 0 and now 1 makes this true while
            /// IsDifferent can still return false.
            /// </summary>
            public override bool IsDifferentForPresentationSynchronization (object obj)
                {
                if (base.IsDifferentForPresentationSynchronization (obj))
                    {
                    return true;
                    }

                GenericGraphicEntity ent = (GenericGraphicEntity)obj;
                return !(this.m_touchForPersistenceOnlyCount == ent.TouchForPersistenceOnlyCount);
                }

            /// <summary>
            /// Base state is restored first, then the proxy is restored from the stored graphic and
            /// persistence flag, then both counters return to their captured values.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
            {
                base.RestoreObjectFrom(obj);

                GenericGraphicEntity ent = obj as GenericGraphicEntity;
                ent.GraphicElementProxy.RestoreFromSnapshot(m_graphic, m_isPersistent);
                ent.TouchCount = m_touchCount;
                ent.TouchForPersistenceOnlyCount = m_touchForPersistenceOnlyCount;
            }
        }

        /// <summary>
        /// Definition for the persistent proxy of <see cref="GenericGraphicEntity"/>.
        /// </summary>
        public class GraphicEntityPersistenceBag : ECGeometricEntityBinder.GeometricEntityPersistenceBag
        {
            #region Public properties
            /// <summary>
            /// Gets the graphic element proxy that is part of the persistent proxy of the original <see cref="GenericGraphicEntity"/>.
            /// </summary>
            public GenericGraphicElementProxy GraphicElementProxy { get; private set; }
            #endregion

            /// <summary>
            ///  Initializes a new instance of the <see cref="GraphicEntityPersistenceBag"/> class.
            /// </summary>
            /// <param name="requiresCivilHandler">If true, this proxy should not be able to convert back to real type directly.</param>
            /// <param name="id">Sync id of the <see cref="GenericGraphicEntity"/> that this proxy is meant for.</param>
            /// <param name="customProperties"> The custom properties proxy object.</param>
            /// <param name="date">The date.</param>
            /// <param name="proxy">Proxy for persisting the graphic element of the <see cref="GenericGraphicEntity"/>.</param>
            public GraphicEntityPersistenceBag(bool requiresCivilHandler, Bentley.RalmeNo.Objects.SyncId id, Bentley.RalmeNo.Model.CustomPropertiesProxy customProperties, double date, GenericGraphicElementProxy proxy)
                : base(requiresCivilHandler, id, customProperties)
            {
                // Stores the given proxy; the handler flag, sync id and custom properties go to
                // the base bag.
                GraphicElementProxy = proxy;
            }

            internal GraphicEntityPersistenceBag(GenericGraphicEntity ent) :
                base(ent)
            {
                // Keeps the entity's proxy, which SetPersistentProxy later passes to
                // AssignGeometryProxy when the bag is applied.
                GraphicElementProxy = ent.GraphicElementProxy; // used for persistence against target store.
            }
        }
    }
}


namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Binds ProfilePointEntity; its parent is ECPointEntity2dBinder.Class, taken directly instead
    /// of through ECClassBinder.
    /// </summary>
    public class ECProfilePointEntityBinder
    {
        #region Constants
        private const string CLASS_ProfilePointEntity = "ProfilePointEntity";
        #endregion

        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        /// <summary>
        /// Class for the CadState object.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Registered as "ProfilePointEntity" with ProfilePointEntity.Create as
                    // factory.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ProfilePointEntity>(CLASS_ProfilePointEntity, ECPointEntity2dBinder.Class, ProfilePointEntity.Create);
                    Bentley.RalmeNo.Objects.ECHelpers.SetClassCanBeNative(m_class);

                    // Holder delegates are attached, but as written they expose no holder and
                    // store none.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Reads the relationship name but returns null for every relationship.
        /// </summary>
        private static Bentley.RalmeNo.Objects.IObjectHolder GetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
        {
            string relationshipName = relation.RelationshipClass.Name;

            return null;
        }

        /// <summary>
        /// Accepts a holder for any relationship without storing it.
        /// </summary>
        private static void SetObjectHolder(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, Bentley.RalmeNo.Objects.IObjectHolder holder)
        {
            string relationshipName = relation.RelationshipClass.Name;
            
        }
    }
}


namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Binds CellEntity as an abstract class: CreateAbstract takes no factory, and
    /// ECParametricCellEntityBinder names this class as its parent.
    /// </summary>
    public class ECCellEntityBinder
    {
        #region Constants
        private const string CLASS_CellEntity = "CellEntity";
        #endregion

        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        /// <summary>
        /// Class for the CadState object.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Parent argument is ECGeometricEntityBinder's class; no delegates are
                    // attached to the abstract class here.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.CreateAbstract<CellEntity>(CLASS_CellEntity, Bentley.RalmeNo.Objects.ECClassBinder<ECGeometricEntityBinder>.Class);
                }
                return m_class;
            }
        }
    }
}

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Binds ParametricCellEntity the same way GenericGraphicEntity is bound, with
    /// ParametricCellElementProxy taking the place of the graphic element proxy.
    /// </summary>
    public class ECParametricCellEntityBinder
    {
        #region Constants
        private const string CLASS_ParametricCellEntity = "ParametricCellEntity";
        #endregion

        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;

        /// <summary>
        /// Class for the CadState object.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // Using ECCellEntityBinder.Class as parent creates the abstract CellEntity
                    // class on first use, before this class.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<ParametricCellEntity>(CLASS_ParametricCellEntity, ECCellEntityBinder.Class, false, ParametricCellEntity.Create);
                    Bentley.RalmeNo.Objects.ECHelpers.SetClassCanBeNative(m_class);

                    m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);
                    m_class.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);
                }
                return m_class;
            }
        }



        /// <summary>
        /// Direct cast: a non-ParametricCellEntity instance throws InvalidCastException.
        /// </summary>
        private static Bentley.RalmeNo.Objects.PersistenceBag GetProxyForPersistence(object instance)
        {
            return new ParametricCellEntityPersistenceBag((Bentley.RalmeNo.GeometryModel.ParametricCellEntity)instance);
        }

        /// <summary>
        /// A bag of another type is ignored; otherwise the cell proxy is attached first and the
        /// base bag's AssignTo then applies the remaining state.
        /// </summary>
        private static void SetPersistentProxy(object instance, Bentley.RalmeNo.Objects.PersistenceBag proxy)
        {
            ParametricCellEntityPersistenceBag persistentProxy = proxy as ParametricCellEntityPersistenceBag;
            if (null != persistentProxy)
            {
                ParametricCellEntity ent = (ParametricCellEntity)instance;

                ent.AssignGeometryProxy(persistentProxy.ParametricCellElementProxy);

                persistentProxy.AssignTo(ent);
            }
        }

        /// <summary>
        /// Releases the instance by calling the entity's own Dispose.
        /// </summary>
        private static void Dispose(object instance)
        {
            ((ParametricCellEntity)instance).Dispose();
        }

        /// <summary>
        /// The target's proxy synchronizes from the source's; when the target has no proxy nothing
        /// is copied.
        /// </summary>
        private static void CopyContent(object targetObject, object sourceObject)
        {
            var sourceCell = (sourceObject as ParametricCellEntity).ParametricCellElementProxy;
            var targetCell = (targetObject as ParametricCellEntity).ParametricCellElementProxy;

            if (!(targetCell is null))
            {
                targetCell.Synchronize(sourceCell);
            }
        }

        private static Bentley.RalmeNo.Objects.ObjectSnapShot GetSnapShot(object instance)
        {
            return new SnapShot(instance as ParametricCellEntity);
        }

        /// <summary>
        /// Adds the parametric cell proxy to the state kept by the geometric entity bag.
        /// </summary>
        public class ParametricCellEntityPersistenceBag : ECGeometricEntityBinder.GeometricEntityPersistenceBag
        {
            private ParametricCellElementProxy m_proxy;

            /// <summary>
            /// Stores the given proxy; the handler flag, sync id and custom properties go to the
            /// base bag.
            /// </summary>
            public ParametricCellEntityPersistenceBag(bool requiresCivilHandler, Bentley.RalmeNo.Objects.SyncId id, Bentley.RalmeNo.Model.CustomPropertiesProxy customProperties, ParametricCellElementProxy proxy)
                            : base (requiresCivilHandler, id, customProperties)
            {
                m_proxy = proxy;
            }

            internal ParametricCellEntityPersistenceBag(ParametricCellEntity ent)
                : base(ent)
            {
                // Keeps the entity's proxy, which SetPersistentProxy later passes to
                // AssignGeometryProxy.
                m_proxy = ent.ParametricCellElementProxy; // used for persistence against target store.
            }

            public ParametricCellElementProxy ParametricCellElementProxy
            {
                get { return m_proxy; }
            }
        }

        /// <summary>
        /// Mirrors the graphic entity snapshot: base state, then cell element and persistence flag,
        /// then TouchCount and TouchForPersistenceOnlyCount.
        /// </summary>
        private class SnapShot : ECGeometricEntityBinder.SnapShot
        {
            private Bentley.RalmeNo.Geometry.ParametricCell.ParametricCellElement m_parametricCell;
            private int m_touchCount;
            private bool m_isPersistent;
            private int m_touchForPersistenceOnlyCount;

            public SnapShot(ParametricCellEntity ent)
            : base(ent)
            {
                m_parametricCell = ent.ParametricCellElementProxy.GetForSnapshot();
                m_isPersistent = ent.ParametricCellElementProxy.IsPersistent;
                m_touchCount = ent.TouchCount;
                m_touchForPersistenceOnlyCount = ent.TouchForPersistenceOnlyCount;
            }

            public override bool IsDifferent(object obj)
            {
                if (base.IsDifferent(obj))
                {
                    return true;
                }

                bool bDirty = false;

                ParametricCellEntity ent = obj as ParametricCellEntity;

                // A snapshot taken while persistent compares only the flag; cell content is
                // compared only when the snapshot was not persistent.
                if (m_isPersistent)
                {
                    if (!ent.ParametricCellElementProxy.IsPersistent)
                        bDirty = true;
                }
                else
                {
                    // Compared with Equals rather than IsSame; a null current cell skips the
                    // comparison and leaves the decision to TouchCount.
                    Bentley.RalmeNo.Geometry.ParametricCell.ParametricCellElement parametricCell = ent.ParametricCellElement;
                    if (parametricCell != null)
                    {
                        if (!bDirty)
                            bDirty = !m_parametricCell.Equals(parametricCell);
                    }
                }
                // Example: captured TouchCount 4 and entity now at 5 marks the entity dirty even
                // when the cells are equal.
                if (!bDirty)
                {
                    // Check for those things that cannot / should not be expressed any other way.
                    if (!bDirty)
                        bDirty = !(m_touchCount == ent.TouchCount);
                }

                return bDirty;
            }

            /// <summary>
            /// Only the base check and TouchForPersistenceOnlyCount decide this; TouchCount and
            /// cell content are not consulted.
            /// </summary>
            public override bool IsDifferentForPresentationSynchronization(object obj)
            {
                if (base.IsDifferentForPresentationSynchronization(obj))
                {
                    return true;
                }

                ParametricCellEntity ent = (ParametricCellEntity)obj;
                return !(this.m_touchForPersistenceOnlyCount == ent.TouchForPersistenceOnlyCount);
            }
            /// <summary>
            /// Order matches the graphic snapshot: base, then proxy from the stored cell and flag,
            /// then both counters.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
            {
                base.RestoreObjectFrom(obj);

                ParametricCellEntity ent = obj as ParametricCellEntity;
                ent.ParametricCellElementProxy.RestoreFromSnapshot(m_parametricCell, m_isPersistent);
                ent.TouchCount = m_touchCount;
                ent.TouchForPersistenceOnlyCount = m_touchForPersistenceOnlyCount;
            }
        }
    }
}
namespace Bentley.RalmeNo.GeometryModel.EC
{

    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.GeometryModel;


    /// <summary>
    /// Exposes a CadState ThreeDCutView to ECObjects.
    /// </summary>
    public class ECThreeDCutViewBinder
        {
        /// <summary>
        /// The EC class name is "UnfoldedClipView", not the .NET type name, and the relationship
        /// name below is built on that EC name.
        /// </summary>
        private const string CLASS_ThreeDCutView = "UnfoldedClipView";
        
        private static ModelLightweightClass m_class;
        
        public static ModelLightweightClass Class 
            {
            get 
                {
                if (null == m_class)
                    {
                    // Parent argument is Model.EC.ECEntityBinder's class; ThreeDCutView.Create is
                    // the factory.
                    m_class = ModelLightweightClass.Create<ThreeDCutView> (CLASS_ThreeDCutView, ECClassBinder<Model.EC.ECEntityBinder>.Class, false, ThreeDCutView.Create);
                    // The class is marked as a graphic attribute and as able to be native before
                    // its delegates are attached.
                    ECHelpers.SetClassIsGraphicAttribute (m_class);
                    ECHelpers.SetClassCanBeNative (m_class);
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                    m_class.SetPersistenceDelegates ( SetPersistentProxy, GetProxyForPersistence );
                    m_class.SetDirtyCheckingDelegates (GetSnapShot, CopyContent, Dispose);
                    }
                return m_class;
                }
            }

        private static ObjectSnapShot GetSnapShot (object obj)
            {
            return new SnapShot ((ThreeDCutView)obj);
            }
        
        /// <summary>
        /// Copies in place: the target keeps its own ClipInformation object and takes the source's
        /// values through SetFrom.
        /// </summary>
        private static void CopyContent (object targetObject, object sourceObject) 
            { 
            ThreeDCutView target = (ThreeDCutView)targetObject;
            ThreeDCutView source = (ThreeDCutView)sourceObject;
            target.GetClipInformation().SetFrom (source.GetClipInformation());
            }


        private static void Dispose(object obj)
            {
            // nothing to do
            }

        #region relationship with profile space

        /// <summary>
        /// Only UnfoldedClipView__GeometricSpace is handled, and the holder is kept in
        /// ProfileSpaceHolder; the direction is not checked, so either direction of that
        /// relationship reaches the same field.
        /// </summary>
        private static void SetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IObjectHolder holder)
            {
            ThreeDCutView ent = instance as ThreeDCutView;
            string relationshipName = relation.RelationshipClass.Name;
            if ( relationshipName == "UnfoldedClipView__GeometricSpace")
                {
                ent.ProfileSpaceHolder = holder;
                }
            }
        
        /// <summary>
        /// Returns ProfileSpaceHolder for UnfoldedClipView__GeometricSpace and null for any other
        /// relationship.
        /// </summary>
        private static IObjectHolder GetObjectHolder (object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
            {
            ThreeDCutView ent = instance as ThreeDCutView;
            string relationshipName = relation.RelationshipClass.Name;
            if ( relationshipName == "UnfoldedClipView__GeometricSpace")
                {
                return ent.ProfileSpaceHolder;
                }
            return null; 
            }

        #endregion

        #region instance persistency
        /// <summary>
        /// Direct casts, so a bag of another type throws InvalidCastException instead of being
        /// skipped as in the graphic and parametric cell binders. Since this bag derives straight
        /// from PersistenceBag, only its proxy is assigned, with no AssignTo call.
        /// </summary>
        private static void SetPersistentProxy (object obj, Bentley.RalmeNo.Objects.PersistenceBag proxy)
            {
            ThreeDCutView threeDCutView = (ThreeDCutView)obj;

            ThreeDCutViewPersistenceBag bag = (ThreeDCutViewPersistenceBag)proxy;
            
            threeDCutView.AssignThreeDCutViewProxy (bag.Proxy);
            }

        private static PersistenceBag GetProxyForPersistence (object obj)
            {
            // Direct cast: a non-ThreeDCutView instance throws InvalidCastException.
            ThreeDCutView threeDCutView = (ThreeDCutView)obj;
            return new ThreeDCutViewPersistenceBag (threeDCutView);
            }

        /// <summary>
        /// Carries only the cut view's proxy, which SetPersistentProxy hands to
        /// AssignThreeDCutViewProxy.
        /// </summary>
        public class ThreeDCutViewPersistenceBag : PersistenceBag
            {
            private ThreeDCutView.IThreeDCutViewProxy m_proxy;

            /// <summary>
            /// Builds the bag from a proxy given directly.
            /// </summary>
            public ThreeDCutViewPersistenceBag (ThreeDCutView.IThreeDCutViewProxy proxy)
                {
                m_proxy = proxy;
                }

            /// <summary>
            /// Builds the bag from a live view by taking its current Proxy.
            /// </summary>
            public ThreeDCutViewPersistenceBag (ThreeDCutView threeDCutView)
                {
                m_proxy = threeDCutView.Proxy;
                }

            public ThreeDCutView.IThreeDCutViewProxy Proxy
                {
                get { return m_proxy; }
                }
            }
        #endregion
        
        /// <summary>
        /// Dirty checking for cut views compares clip information only; no touch counter is
        /// involved.
        /// </summary>
        private class SnapShot : ObjectSnapShot
            {
            private ThreeDCutView.ClipInformation m_clipInformation;
            public SnapShot (ThreeDCutView ent)
                {
                ThreeDCutView.ClipInformation info = ent.GetClipInformation();
                // CopyContent and RestoreObjectFrom change the entity by calling SetFrom on what
                // GetClipInformation returns, so the snapshot copies those values into a fresh
                // ClipInformation instead of keeping that object.
                m_clipInformation = new ThreeDCutView.ClipInformation();
                m_clipInformation.SetFrom (info);
                }
            
            public override bool IsDifferent (object obj)
                {
                ThreeDCutView ent = (ThreeDCutView)obj;
                // Any difference IsEquals finds between the captured and current clip information
                // marks the view as dirty.
                return !(m_clipInformation.IsEquals (ent.GetClipInformation()));
                }
            
            public override void RestoreObjectFrom (object obj)
                {
                ThreeDCutView ent = (ThreeDCutView)obj;
                // Restores in place by copying the captured values into the entity's own
                // ClipInformation.
                ent.GetClipInformation().SetFrom(m_clipInformation);
                }
            }
        
        }
}
