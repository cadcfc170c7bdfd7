using Bentley.RalmeNo.Graphics.Engine;
using Bentley.Collections;
using Bentley.ECObjects;
using Bentley.ECObjects.DgnPlatform;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.Exceptions;
using Bentley.PowerPlatform.FeatureAspects;
using Bentley.PowerPlatform.FeatureAspects.Internal;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Engine = Bentley.RalmeNo.Objects.Engine;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Type Safe LightweightClass
    /// </summary>
    public partial class ModelLightweightClass : TypedLightweightClass
    {
        #region Delegates

        GetObjectListDelegate m_getObjectListDelegate;
        SetObjectListDelegate m_setObjectListDelegate;
        SetObjectEnumerableDelegate m_setObjectEnumerableDelegate;
        HasEnumerableDelegateForRelationDelegate m_hasEnumerableDelegateForRelationDelegate;
        GetObjectListWithPropertiesDelegate m_getObjectListWithPropertiesDelegate;
        SetObjectListWithPropertiesDelegate m_setObjectListWithPropertiesDelegate;
        GetNamedObjectListDelegate m_getNamedObjectListDelegate;
        SetNamedObjectListDelegate m_setNamedObjectListDelegate;
        GetNamedObjectHolderDelegate m_getNamedObjectHolderDelegate;
        SetNamedObjectHolderDelegate m_setNamedObjectHolderDelegate;
        GetObjectHolderWithPropertiesDelegate m_getObjectHolderWithPropertiesDelegate;
        SetObjectHolderWithPropertiesDelegate m_setObjectHolderWithPropertiesDelegate;
        GetObjectHolderDelegate m_getObjectHolderDelegate;
        SetObjectHolderDelegate m_setObjectHolderDelegate;

        GetInstanceIdDelegate m_getInstanceIdDelegate;
        SetInstanceIdDelegate m_setInstanceIdDelegate;

        internal GetSnapshotDelegate m_getSnapshotDelegate;
        ResetTransactionFlagsDelegate m_resetTransactionFlagsDelegate;
        SetNoECDataFromPersistenceDelegate m_setNoECDataFromPersistenceDelegate;
        GetNoECDataToPersistenceDelegate m_getNoECDataToPersistenceDelegate;
        SetDateDelegate m_setDateDelegate;
        SetModelTagDelegate m_setModelTagDelegate;
        GetModelTagDelegate m_getModelTagDelegate;
        DisposeDelegate m_disposeDelegate;
        SynchronizeInstanceDelegate m_synchronizeInstanceDelegate;
        ConvertUnitsDelegate m_convertUnitsDelegate;

        #endregion

        #region Private fields

        Dictionary<DirectedRelationship, ModelLightweightClass> m_relationshipDelegates = new Dictionary<DirectedRelationship, ModelLightweightClass>();

        Dictionary<DirectedRelationship, bool> m_referenceRel; //used to see if they create an object before
        Dictionary<DirectedRelationship, string> m_keyDescriptors = new Dictionary<DirectedRelationship, string>();
        private ModelLightweightClass m_setInstanceIdClass;
        private ModelLightweightClass m_getInstanceIdClass;
        Dictionary<string, Engine.DirectedRelationshipDescriptor> m_directedRelationships;
        ModelLightweightClass m_unknownSubstitute;
        ModelLightweightClass m_unknownSubstituteOf;

        IECClass m_hwClass;
        IECClass m_hwClassEq;

        #endregion

        #region Ctors

        /// <summary>
        /// Initializes a new instance of the "ModelLightweightClass" class without a base class.
        /// </summary>
        /// <param name="className">Name of the class.</param>
        /// <param name="clrType">Type of the CLR.</param>
        /// <param name="factoryMethod">The factory method.</param>
        protected ModelLightweightClass(string className, Type clrType, Func<object> factoryMethod)
            : base(className, clrType, factoryMethod)
        {
            if (clrType != null)
                SetClassAttributes(this, clrType);
        }

        /// <summary>
        /// Initializes a new instance of the "ModelLightweightClass" class.
        /// </summary>
        /// <param name="className">Name of the class.</param>
        /// <param name="isStruct">if set to <c>true</c> [is struct].</param>
        /// <param name="clrType">Type of the CLR.</param>
        /// <param name="factoryMethod">The factory method.</param>
        protected ModelLightweightClass(string className, bool isStruct, Type clrType, Func<object> factoryMethod)
            : base(className, isStruct, clrType, factoryMethod)
        {
            if (clrType != null)
                SetClassAttributes(this, clrType);
        }

        /// <summary>
        /// Initializes a new instance of the "ModelLightweightClass" class.
        /// </summary>
        /// <param name="className">Name of the class.</param>
        /// <param name="baseClass">The base class.</param>
        /// <param name="clrType">Type of the CLR.</param>
        /// <param name="factoryMethod">The factory method.</param>
        protected ModelLightweightClass(string className, ModelLightweightClass baseClass, Type clrType, Func<object> factoryMethod)
            : base(className, baseClass, clrType, factoryMethod)
        {
            if (clrType != null)
                SetClassAttributes(this, clrType);
        }


        /// <summary>
        /// Initializes a new instance of the "ModelLightweightClass" class.
        /// </summary>
        /// <param name="className">Name of the class.</param>
        /// <param name="baseClass">The base class.</param>
        /// <param name="isStruct"> if set to <c>true</c> [is struct].</param>
        /// <param name="clrType">Type of the CLR.</param>
        /// <param name="factoryMethod">The factory method.</param>
        protected ModelLightweightClass(string className, IECClass baseClass, bool isStruct, Type clrType, Func<object> factoryMethod)
            : base(className, baseClass, isStruct, clrType, factoryMethod)
        {
            // The base class type is checked only after the base constructor and the attribute
            // setup have run, so a wrong base still throws but only after those steps.
            if (clrType != null)
                SetClassAttributes(this, clrType);
            if (baseClass != null && !(baseClass is ModelLightweightClass))
            {
                throw new Exception("NotAModelLightweightClass");
            }
        }

        #endregion

        #region Create methods

        /// <summary>
        /// Creates a ModelLightweightClass with the factory method returning CLR type.
        /// </summary>
        /// <typeparam name="T_clrType">Type of the CLR.</typeparam>
        /// <param name="className">Name of the class.</param>
        /// <param name="factoryMethod">The factory method.</param>
        public static ModelLightweightClass Create<T_clrType>(string className, Func<T_clrType> factoryMethod) where T_clrType : class
        {
            return new ModelLightweightClass(className, typeof(T_clrType), factoryMethod);
        }

        /// <summary>
        /// Creates a ModelLightweightClass with the factory method returning CLR type.
        /// </summary>
        /// <typeparam name="T_clrType">Type of the CLR.</typeparam>
        /// <param name="className">Name of the class.</param>
        /// <param name="isStruct">if set to <c>true</c> [is struct].</param>
        /// <param name="factoryMethod">The factory method.</param>
        public static ModelLightweightClass Create<T_clrType>(string className, bool isStruct, Func<T_clrType> factoryMethod) where T_clrType : class
        {
            return new ModelLightweightClass(className, isStruct, typeof(T_clrType), factoryMethod);
        }

        /// <summary>
        /// Creates a LightweightClass with the factory method returning CLR type Type.
        /// </summary>
        /// <typeparam name="T_clrType">Type of the CLR.</typeparam>
        /// <param name="className">Name of the class.</param>
        /// <param name="baseClass">The base class.</param>
        /// <param name="factoryMethod">The factory method.</param>
        public static ModelLightweightClass Create<T_clrType>(string className, ModelLightweightClass baseClass, Func<T_clrType> factoryMethod) where T_clrType : class
        {
            // The base class must already belong to a schema, because heavyweight schema lookups
            // for the base go through that schema.
            if (baseClass != null && (baseClass.Schema == null))
            {
                throw new InvalidOperationException("Base class " + baseClass.Name + " of " + className
                    + " needs to be explicitily added to its schema.");
            }
            return new ModelLightweightClass(className, baseClass, typeof(T_clrType), factoryMethod);
        }


        /// <summary>
        /// Creates a LightweightClass with the factory method returning CLR type Type.
        /// </summary>
        /// <typeparam name="T_clrType">Type of the CLR.</typeparam>
        /// <param name="className">Name of the class.</param>
        /// <param name="baseClass">The base class.</param>
        /// <param name="isStruct">if set to <c>true</c> [is struct].</param>
        /// <param name="factoryMethod">The factory method.</param>
        public static ModelLightweightClass Create<T_clrType>(string className, ModelLightweightClass baseClass, bool isStruct, Func<T_clrType> factoryMethod) where T_clrType : class
        {
            if (baseClass != null && (baseClass.Schema == null))
            {
                throw new InvalidOperationException("Base class " + baseClass.Name + " of " + className
                    + " needs to be explicitily added to its schema.");
            }
            return new ModelLightweightClass(className, baseClass, isStruct, typeof(T_clrType), factoryMethod);
        }

        #endregion

        #region CreateAbstract methods

        /// <summary>
        /// Private function to throw an exception, indicating the instantiation of an abstract class has been attempted. 
        /// </summary>
        static object CreateInstanceFactory()
        {
            throw new InvalidOperationException("Instantiation of AbstractClass Attempted");
        }

        /// <summary>
        /// Creates an abstract ModelLightweightClass.
        /// </summary>
        /// <typeparam name="T_clrType">Type of the CLR.</typeparam>
        /// <param name="className">Name of the class.</param>
        public static ModelLightweightClass CreateAbstract<T_clrType>(string className) where T_clrType : class
        {
            return new ModelLightweightClass(className, typeof(T_clrType), CreateInstanceFactory);
        }

        /// <summary>
        /// Creates an abstract ModelLightweightClass.
        /// </summary>
        /// <typeparam name="T_clrType">Type of the CLR.</typeparam>
        /// <param name="className">Name of the class.</param>
        /// <param name="isStruct">if set to <c>true</c> [is struct].</param>
        public static ModelLightweightClass CreateAbstract<T_clrType>(string className, bool isStruct) where T_clrType : class
        {
            return new ModelLightweightClass(className, isStruct, typeof(T_clrType), CreateInstanceFactory);
        }

        /// <summary>
        /// Creates an abstract ModelLightweightClass
        /// </summary>
        /// <typeparam name="T_clrType">Type of the CLR.</typeparam>
        /// <param name="className">Name of the class.</param>
        /// <param name="baseClass">The base class.</param>
        public static ModelLightweightClass CreateAbstract<T_clrType>(string className, ModelLightweightClass baseClass) where T_clrType : class
        {
            return new ModelLightweightClass(className, baseClass, typeof(T_clrType), CreateInstanceFactory);
        }

        /// <summary>
        /// Creates an abstract ModelLightweightClass.
        /// </summary>
        /// <typeparam name="T_clrType">Type of the CLR.</typeparam>
        /// <param name="className">Name of the class.</param>
        /// <param name="baseClass">The base class.</param>
        /// <param name="isStruct">if set to <c>true</c> [is struct].</param>
        public static ModelLightweightClass CreateAbstract<T_clrType>(string className, IECClass baseClass, bool isStruct) where T_clrType : class
        {
            return new ModelLightweightClass(className, baseClass, isStruct, typeof(T_clrType), CreateInstanceFactory);
        }

        #endregion

        /// <summary>
        /// Resolves which class in the hierarchy owns the callbacks for a relation. The result is
        /// cached per relation only when the first base class supports the relation; otherwise this
        /// class is returned and nothing is cached. A cached value can be null once GetRelationship
        /// has marked the relation as having no handler, so callers must test for null.
        /// </summary>
        private ModelLightweightClass GetLightweightClassForRelation(DirectedRelationship relation)
        {
            ModelLightweightClass lwClass = this;
            if (!m_relationshipDelegates.ContainsKey(relation))
            {
                if (HasBaseClasses && relation.RelateeSupportClass(m_baseClasses[0]))
                {
                    // Walks down the first-base chain to the most basic class that still supports
                    // the relation, so callbacks registered on that class serve every derived
                    // class.
                    lwClass = ((ModelLightweightClass)m_baseClasses[0]).GetBaseClassForRelationship(relation);
                    m_relationshipDelegates.Add(relation, lwClass);
                }
            }
            else
            {
                lwClass = m_relationshipDelegates[relation];
            }
            return lwClass;
        }

        /// <summary>
        /// Finds the nearest class, starting with this one and following the first base class, that
        /// has a get-instance-id callback. The answer is cached in m_getInstanceIdClass so the walk
        /// happens only once per class. When no class in the chain has a callback, the root class
        /// is cached and its descriptor lookup returns null.
        /// </summary>
        private ModelLightweightClass GetLightweightClassForGetInstanceId()
        {
            ModelLightweightClass lwClass = this;
            if (m_getInstanceIdClass == null)
            {
                // A class with its own callback, or one with no base class, stops the walk and
                // caches itself.
                if (HasBaseClasses && m_getInstanceIdDelegate == null)
                {
                    lwClass = ((ModelLightweightClass)m_baseClasses[0]).GetLightweightClassForGetInstanceId();
                    m_getInstanceIdClass = lwClass;
                }
                else
                {
                    m_getInstanceIdClass = lwClass;
                }
            }
            else
            {
                lwClass = m_getInstanceIdClass;
            }
            return lwClass;
        }

        /// <summary>
        /// Mirrors the get lookup for the set-instance-id callback. The set and get owners are
        /// cached separately because they can be registered on different classes.
        /// </summary>
        private ModelLightweightClass GetLightweightClassForSetInstanceId()
        {
            ModelLightweightClass lwClass = this;
            if (m_setInstanceIdClass == null)
            {
                if (HasBaseClasses && m_setInstanceIdDelegate == null)
                {
                    lwClass = ((ModelLightweightClass)m_baseClasses[0]).GetLightweightClassForSetInstanceId();
                    m_setInstanceIdClass = lwClass;
                }
                else
                {
                    m_setInstanceIdClass = lwClass;
                }
            }
            else
            {
                lwClass = m_setInstanceIdClass;
            }
            return lwClass;
        }

        /// <summary>
        /// Tries the list callbacks in a fixed order: plain list, then list with properties, then
        /// named list. The first non-null result wins, so a class that registers more than one kind
        /// gets the plain list first.
        /// </summary>
        private object GetObjectList(object instance, DirectedRelationship relation)
        {
            object objectList = null;

            if (m_getObjectListDelegate != null)
            {
                objectList = m_getObjectListDelegate(instance, relation);
            }

            if (objectList == null)
            {
                if (m_getObjectListWithPropertiesDelegate != null)
                {
                    objectList = m_getObjectListWithPropertiesDelegate(instance, relation);
                }
            }

            if (objectList == null)
            {
                if (m_getNamedObjectListDelegate != null)
                {
                    objectList = m_getNamedObjectListDelegate(instance, relation);
                }
            }

            return objectList;
        }

        /// <summary>
        /// Tries the holder callbacks in a fixed order: plain holder, then holder with properties,
        /// then named holder. The first non-null result wins.
        /// </summary>
        private object GetObjectHolder(object instance, DirectedRelationship relation)
        {
            object objectHolder = null;

            if (objectHolder == null)
            {
                if (m_getObjectHolderDelegate != null)
                {
                    objectHolder = m_getObjectHolderDelegate(instance, relation);
                }
            }

            if (objectHolder == null)
            {
                if (m_getObjectHolderWithPropertiesDelegate != null)
                {
                    objectHolder = m_getObjectHolderWithPropertiesDelegate(instance, relation);
                }
            }

            if (objectHolder == null)
            {
                if (m_getNamedObjectHolderDelegate != null)
                {
                    objectHolder = m_getNamedObjectHolderDelegate(instance, relation);
                }
            }
            return objectHolder;
        }

        /// <summary>
        /// The cardinality of the related end decides the shape. An unbounded upper limit on the
        /// target (forward) or on the source (backward) means a list; any bounded limit, including
        /// 1, means a single holder.
        /// </summary>
        private object GetRelationshipObject(object instance, DirectedRelationship relation)
        {
            object relationshipObject = null;
            // if it is true we have a list if not we have an object
            if ((relation.RelatedDirection == RelatedInstanceDirection.Forward
                && relation.RelationshipClass.Target.Cardinality.IsUpperLimitUnbounded())
                || (relation.RelatedDirection == RelatedInstanceDirection.Backward
                && relation.RelationshipClass.Source.Cardinality.IsUpperLimitUnbounded()))
            {
                relationshipObject = GetObjectList(instance, relation);
            }
            else
            {
                relationshipObject = GetObjectHolder(instance, relation);
            }
            return relationshipObject;
        }

        private ModelLightweightClass GetBaseClassForRelationship(DirectedRelationship relation)
        {
            if (HasBaseClasses && relation.RelateeSupportClass(m_baseClasses[0]))
            {
                return ((ModelLightweightClass)m_baseClasses[0]).GetBaseClassForRelationship(relation);
            }
            return this;
        }

        /// <summary>
        /// Consults only the plain holder callback. Holders with properties or named holders are
        /// not returned here, unlike GetObjectHolder.
        /// </summary>
        private IObjectHolder GetRelationshipHolderObject(object instance, DirectedRelationship relation)
        {
            if (m_getObjectHolderDelegate != null)
            {
                return m_getObjectHolderDelegate(instance, relation);
            }
            return null;
        }

        /// <summary>
        /// Consults only the plain list callback, unlike GetObjectList which also tries the
        /// properties and named variants.
        /// </summary>
        private IList GetRelationshipListObject(object instance, DirectedRelationship relation)
        {
            if (m_getObjectListDelegate != null)
            {
                return m_getObjectListDelegate(instance, relation);
            }
            return null;
        }


        /// <summary>
        /// A relation counts as referenced when any list or holder callback returns a non-null
        /// object for the instance.
        /// </summary>
        bool ReferenceRelationshipObject(DirectedRelationship relation, object instance)
        {
            return null != GetRelationshipObject(instance, relation);
        }

        bool ReferenceRelationship(DirectedRelationship relation, object instance)
        {
            bool isReferenced = false;

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            if (trueClass != null)
            {
                isReferenced = trueClass.ReferenceRelationshipObject(relation, instance);
            }
            return isReferenced;
        }


        private void SetObjectEnumerableObject(object instance, DirectedRelationship relation, IList list)
        {
            if (m_setObjectEnumerableDelegate != null)
            {
                m_setObjectEnumerableDelegate(instance, relation, list);
            }
        }

        /// <summary>
        /// False when no has-enumerable callback is registered, so relations then fall back to the
        /// list or holder setters.
        /// </summary>
        private bool HasEnumerable(DirectedRelationship relation)
        {
            return m_hasEnumerableDelegateForRelationDelegate != null
                && m_hasEnumerableDelegateForRelationDelegate(relation);
        }

        private void SetObjectListObject(object instance, DirectedRelationship relation, IList list)
        {
            if (m_setObjectListDelegate != null)
            {
                m_setObjectListDelegate(instance, relation, list);
            }
        }

        private void SetObjectListWithPropertiesObject(object instance, DirectedRelationship relation, IListWithProperties list)
        {
            if (m_setObjectListWithPropertiesDelegate != null)
            {
                m_setObjectListWithPropertiesDelegate(instance, relation, list);
            }
        }

        private void SetNamedObjectListObject(object instance, DirectedRelationship relation, INamedList list)
        {
            if (m_setNamedObjectListDelegate != null)
            {
                m_setNamedObjectListDelegate(instance, relation, list);
            }
        }

        private void SetObjectHolderObject(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (m_setObjectHolderDelegate != null)
            {
                m_setObjectHolderDelegate(instance, relation, holder);
            }
        }

        private void SetNamedObjectHolderObject(object instance, DirectedRelationship relation, INamedObjectHolder holder)
        {
            if (m_setNamedObjectHolderDelegate != null)
            {
                m_setNamedObjectHolderDelegate(instance, relation, holder);
            }
        }

        private void SetObjectHolderWithPropertiesObject(object instance, DirectedRelationship relation, IObjectHolderWithProperties holder)
        {
            if (m_setObjectHolderWithPropertiesDelegate != null)
            {
                m_setObjectHolderWithPropertiesDelegate(instance, relation, holder);
            }
        }

        /// <summary>
        /// Returns null both when no callback is registered and when the callback returns a null
        /// id, so callers cannot tell the two cases apart.
        /// </summary>
        private InstanceIdDescriptor GetInstanceIdDescriptor(object instance)
        {
            if (m_getInstanceIdDelegate != null)
            {
                string instanceId = m_getInstanceIdDelegate(instance);
                if (instanceId != null)
                {
                    return InstanceIdHelper.GetInstanceIdDescriptor(instanceId);
                }
            }
            return null;
        }

        /// <summary>
        /// The stored id combines the object space id, as its decimal string, with the caller's id
        /// through InstanceIdHelper. The caller's id is not stored as given.
        /// </summary>
        private void SetInstanceIdDescriptor(object instance, uint objectSpaceId, string instanceId)
        {
            if (m_setInstanceIdDelegate != null)
            {
                instanceId = InstanceIdHelper.GetInstanceId(objectSpaceId.ToString(), instanceId);
                m_setInstanceIdDelegate(instance, instanceId);
            }
        }

        /// <summary>
        /// Passes null through the set callback to clear the id; does nothing when no set callback
        /// is registered.
        /// </summary>
        private void NullifyInstanceIdDescriptor(object instance)
        {
            if (m_setInstanceIdDelegate != null)
            {
                m_setInstanceIdDelegate(instance, null);
            }
        }

        /// <summary>
        /// Descriptors are cached per class under a string key built from the relationship schema
        /// prefix, the relation text, and this class's schema prefix and name. Including this class
        /// in the key keeps two classes that share a relation from sharing a descriptor.
        /// </summary>
        internal Engine.DirectedRelationshipDescriptor GetDirectedRelationshipDescriptor(DirectedRelationship relation)
        {
            Engine.DirectedRelationshipDescriptor relDescr = null;
            if (m_directedRelationships == null)
            {
                m_directedRelationships = new Dictionary<string, Engine.DirectedRelationshipDescriptor>();
            }
            string key;
            // The key string is cached separately per relation. Reset clears the descriptors but
            // keeps these keys, which is harmless because a key depends only on names.
            if (!m_keyDescriptors.TryGetValue(relation, out key))
            {
                key = relation.RelationshipClass.Schema.NamespacePrefix
                    + relation.ToString() + Schema.NamespacePrefix + Name;
                m_keyDescriptors.Add(relation, key);
            }
            if (!m_directedRelationships.TryGetValue(key, out relDescr))
            {
                relDescr = new Engine.DirectedRelationshipDescriptor(this, relation);
                m_directedRelationships.Add(key, relDescr);
            }
            return relDescr;
        }

        #region Heavyweight types

        /// <summary>
        /// Base class for heavyweight classes, for implicit relationships.
        /// Only implicit class (or its heavyweight version) are related to schema.
        /// </summary>
        public IECClass HeavyweightClass
        {
            get { return m_hwClass; }
        }

        // This property differs with 'HeavyweightClass' only for classes in an implicit lightweight schema that are new (not native to dgndb)
        // Those will have HeavyweightClass in an implicit heavyweight schema, and EquivalentNativeHeavyweightClass in a native heavyweight schema.
        /// <summary>
        /// Heavyweight class for native classes that have been inherited virtually.
        /// </summary>
        public IECClass EquivalentNativeHeavyweightClass
        {
            get
            {
                return m_hwClassEq;
            }
        }

        /// <summary>
        /// Drops the cached heavyweight classes and relationship descriptors so they are rebuilt on
        /// next use. The relation-owner and instance-id owner caches are not cleared.
        /// </summary>
        internal void Reset()
        {
            m_hwClass = null;
            m_hwClassEq = null;
            if (m_directedRelationships != null)
                m_directedRelationships.Clear();
        }

        /// <summary>
        /// Gets the heavyweight class from instance.
        /// </summary>
        /// <param name="instance">The instance.</param>
        public IECClass GetHeavyweightClassFromInstance(LightweightInstance instance)
        {
            // Instances marked as equivalent-native use the native-equivalent heavyweight class;
            // all others use the implicit or explicit one.
            IECClass ecClass = Objects.DataAccess.EquivalentNativeAccessor.IsContainedIn(instance) ? m_hwClassEq : m_hwClass;

            // When no heavyweight class was built, falls back to the class recorded on the
            // instance when it was read from a heavyweight instance of an unknown class.
            if (ecClass == null)
            {
                ecClass = Objects.DataAccess.UnknownClassAccessor.GetFrom(instance);
            }

            return ecClass;
        }

        /// <summary>
        /// Assumes CreateHeavyweightClassInSchema has already run; before that, m_hwClass is null.
        /// </summary>
        internal IECSchema HeavyweightSchema
        {
            get
            {
                return m_hwClass.Schema;
            }
        }

        #endregion

        /// <summary>
        /// Copies a property only when the target class defines the same access string, the source
        /// value is not null, and the property is not a calculated one. A calculated property is
        /// still copied when its IsDefaultValueOnly flag is true, because then its value is only a
        /// default.
        /// </summary>
        public static void CopyPropertyValues(IECInstance target, IECInstance source)
        {
            foreach (IECPropertyValue pv in source)
            {
                bool copy = true;
                // The calculated-property specification lives in the
                // Bentley_Standard_CustomAttributes schema; a property without it is always
                // eligible.
                IECInstance customAttr = pv.Property.GetCustomAttributes("Bentley_Standard_CustomAttributes", "CalculatedECPropertySpecification");
                if (customAttr != null && !((bool)customAttr["IsDefaultValueOnly"].NativeValue))
                    copy = false;
 
                // do not copy properties that do not exist in the target class
                var existProp = target.ClassDefinition.FindProperty(pv.AccessString);
                if (existProp == null)
                {
                    copy = false;
                }
                if (copy)
                {
                    // Null source values are skipped rather than copied, so a target value that is
                    // already set is left unchanged.
                    if (!pv.IsNull)
                    {
                        IECPropertyValue TargetProp = target[pv.AccessString];
                        if (TargetProp != null)
                            pv.CopyValue( TargetProp);
                    }
                }
            }
        }

        /// <summary>
        /// Builds a standalone heavyweight instance from a lightweight one: copies the properties
        /// and id, adds the unmapped persistence data and model tag as reserved extended-data
        /// entries, then adds the remaining extended data. Returns null for a null input.
        /// </summary>
        internal static IECInstance GetHeavyweightInstance(LightweightInstance lwInstance)
        {
            if (lwInstance == null)
                return null;

            ModelLightweightClass lightweightClass = lwInstance.ClassDefinition as ModelLightweightClass;

            StandaloneECDInstance hwInstance = new StandaloneECDInstance(lightweightClass.GetHeavyweightClassFromInstance(lwInstance));

            CopyPropertyValues(hwInstance, lwInstance);

            hwInstance.InstanceId = lwInstance.InstanceId;
            object noECData = lightweightClass.GetNoECDataToPersistence(lwInstance.InstanceData);
            // The unmapped data entry is added only when the persistence callback, on this class
            // or a base class, returns something.
            if (noECData != null)
                ((IAddAndSetNamedValues<object>)hwInstance.ExtendedDataValueSetter).Add("ECInstance.NoECPersistentDataKey", noECData);
            // The model tag is added only when this class itself has a get callback. It is stored
            // as int, so a uint above int.MaxValue is stored as a negative value; for example
            // 4294967295 becomes -1.
            uint modelTag;
            if (lightweightClass.GetModelTag(lwInstance.InstanceData, out modelTag))
                ((IAddAndSetNamedValues<object>)hwInstance.ExtendedDataValueSetter).Add("ECInstance.ModelTag", (int)modelTag);

            foreach (KeyValuePair<string, object> entry in ((IReadAndRemoveNamedValues<object>)lwInstance.ExtendedData))
            {
                // The two reserved keys were already written from the callbacks above. Skipping
                // them here keeps stale copies in the lightweight extended data from being added
                // twice.
                if (entry.Key != "ECInstance.NoECPersistentDataKey" && entry.Key != "ECInstance.ModelTag")
                    ((IAddAndSetNamedValues<object>)hwInstance.ExtendedDataValueSetter).Add(entry);
            }

            // Links the heavyweight instance back to its lightweight source so later steps can
            // find the original object.
            DataAccess.DynamicObjectHolder.Set(hwInstance, lwInstance);

            return hwInstance;
        }

        /// <summary>
        /// Returns null when neither the heavyweight class nor any of its first-base ancestors maps
        /// to a lightweight class with an unknown substitute.
        /// </summary>
        internal static LightweightInstance GetLightweightInstance(IECInstance hwInstance)
        {
            bool isEquivalentNative;
            ModelLightweightClass lightweightClass = GetFromHeavyweight(hwInstance.ClassDefinition, out isEquivalentNative);
            if (lightweightClass != null)
            {
                LightweightInstance lwInstance = lightweightClass.CreateInstance() as LightweightInstance;

                // The original heavyweight class is recorded on the lightweight instance so that
                // GetHeavyweightClassFromInstance can restore it when this class has no
                // heavyweight class of its own.
                Objects.DataAccess.UnknownClassAccessor.Set(lwInstance, hwInstance.ClassDefinition);
                CopyPropertyValues(lwInstance, hwInstance);

                lwInstance.InstanceId = hwInstance.InstanceId;
                // The equivalent-native mark makes the instance persist later through the
                // native-equivalent heavyweight class.
                if (isEquivalentNative)
                {
                    Objects.DataAccess.EquivalentNativeAccessor.Set(lwInstance);
                }
                return lwInstance;
            }
            return null;
        }

        /// <summary>
        /// Whether the heavyweight instance has a lightweight  wrapper instance or not
        /// </summary>
        /// <param name="hwInstance">The heavyweight instance.</param>
        public static bool IsManagedInstance(IECInstance hwInstance)
        {
            // This builds a full lightweight instance only to test for a mapping, so it costs a
            // creation and a property copy on every call.
            return GetLightweightInstance(hwInstance) != null;
        }

        /// <summary>
        /// Whether the heavyweight class has an equivalent native class or not
        /// </summary>
        /// <param name="hwName">The HW schema name.</param>
        /// <param name="nativeName">The Native schema name.</param>
        public static bool IsEquivalentNativeSchemaName(string hwName, string nativeName)
        {
            // The native name must be the heavyweight name with the NATEQ_ prefix. For example,
            // "NATEQ_Roads" and "Roads" give true, while "Roads" and "Roads" give false.
            return nativeName.StartsWith("NATEQ_") && hwName == nativeName.Substring("NATEQ_".Length);
        }

        /// <summary>
        /// Determines whether [is equivalent class] [the specified EC class].
        /// </summary>
        /// <param name="ecClass">The EC class.</param>
        public bool IsEquivalentClass(IECClass ecClass)
        {
            if (ecClass == null)
                return false;
            if (ecClass.Is(this) || ecClass.Is(HeavyweightClass) || ecClass.Is(EquivalentNativeHeavyweightClass))
                return true;
            // Requires HeavyweightClass to be built, because its schema supplies the name and
            // version compared here.
            if ((Name == ecClass.Name) && (HeavyweightClass.Schema.Name == ecClass.Schema.Name)
                && (HeavyweightClass.Schema.VersionMajor == ecClass.Schema.VersionMajor))
                return true;
            return false;
        }

        /// <summary>
        /// Determines whether ecClass is an equivalent native version of implicitClass
        /// </summary>
        /// <param name="ecClass">The EC class.</param>
        /// <param name="implicitClass">The implicit class.</param>
        public static bool IsEquivalentNativeClass(IECClass ecClass, IECClass implicitClass)
        {
            if (ModelLightweightSchema.GetFromHeavyweight(ecClass.Schema) == null
                || ModelLightweightSchema.GetFromHeavyweight(implicitClass.Schema) == null)
            {
                return false;
            }
            if (ecClass.Name != implicitClass.Name)
            {
                return false;
            }
            return IsEquivalentNativeSchemaName(ecClass.Schema.Name, implicitClass.Schema.Name);
        }

        /// <summary>
        /// Only the first base class is followed; other base classes never take part in the lookup.
        /// </summary>
        private static IECClass GetBaseClass(IECClass hwClass)
        {
            if (hwClass.HasBaseClasses)
            {
                return hwClass.BaseClasses[0];
            }
            return null;
        }

        /// <summary>
        /// Direct mapping first: the lightweight class with the same name in the lightweight schema
        /// of the heavyweight class.
        /// </summary>
        private static ModelLightweightClass GetFromHeavyweight(IECClass hwClass, out bool isEquivalentNative)
        {
            isEquivalentNative = false;
            if (hwClass == null)
                return null;

            ModelLightweightSchema lightweightSchema = ModelLightweightSchema.GetFromHeavyweight(hwClass.Schema, out isEquivalentNative);
            if (lightweightSchema != null)
            {
                ModelLightweightClass lwClass = lightweightSchema.GetClassAsModelLightweight(hwClass.Name);
                if (lwClass != null)
                    return lwClass;
            }

            // Otherwise walks the first-base chain and returns the unknown substitute of the
            // nearest mapped ancestor that has one. Mapped ancestors without a substitute are
            // passed over, and the result is null when the chain ends.
            ModelLightweightClass baseClass;
            while (true)
            {
                hwClass = GetBaseClass(hwClass);
                if (hwClass == null)
                    return null;
                // isEquivalentNative is overwritten at each step, so it reports on the ancestor
                // that finally matched.
                lightweightSchema = ModelLightweightSchema.GetFromHeavyweight(hwClass.Schema, out isEquivalentNative);
                if (lightweightSchema != null)
                {
                    baseClass = lightweightSchema.GetClassAsModelLightweight(hwClass.Name);
                    if ((baseClass != null) && (baseClass.UnknownSubstitute != null))
                        break;
                }
            }

            return baseClass.UnknownSubstitute;
        }

        public static ModelLightweightClass GetFromHeavyweight(IECClass hwClass)
        {
            bool isEquivalentNative = false;
            return GetFromHeavyweight(hwClass, out isEquivalentNative);
        }

        /// <summary>
        /// Converts between lightweight and Heavyweight versions of relationship class
        /// </summary>
        /// <param name="hwClass"></param>
        public static IECRelationshipClass GetFromHeavyweight(IECRelationshipClass hwClass)
        {
            // Assumes the heavyweight schema maps to a lightweight schema; a null mapping makes
            // the GetClass call throw.
            IECSchema lwSchema = ModelLightweightSchema.GetFromHeavyweight(hwClass.Schema);
            return lwSchema.GetClass(hwClass.Name) as IECRelationshipClass;
        }

        /// <summary>
        /// Gets the heavyweight form a lightweight class definition
        /// </summary>
        /// <param name="ecInstance"></param>
        internal static IECClass GetHeavyweightClass(IECInstance ecInstance)
        {
            var hwClass = ecInstance.ClassDefinition as ModelLightweightClass;
            if (hwClass == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentException("Not a ModelLightweightInstance", "ecInstance"));
            }
            return hwClass.GetHeavyweightClassFromInstance(ecInstance as LightweightInstance);
        }

        /// <summary>
        /// Explicit schema first, then implicit schema. A relationship class found in both resolves
        /// to the explicit one.
        /// </summary>
        internal static IECRelationshipClass GetHeavyweightRelationshipClass(IECRelationshipClass lwClass)
        {
            IECRelationshipClass hwClass = null;
            ModelLightweightSchema lightweightSchema = lwClass.Schema as ModelLightweightSchema;

            IECSchema hwSchema = lightweightSchema.HeavyweightSchemaForExplicitClasses.Schema;
            if (hwSchema != null)
            {
                hwClass = hwSchema.GetClass(lwClass.Name) as IECRelationshipClass;
            }
            if (hwClass == null)
            {
                hwSchema = lightweightSchema.HeavyweightSchemaForImplicitClasses.Schema;
                if (hwSchema != null)
                {
                    hwClass = hwSchema.GetClass(lwClass.Name) as IECRelationshipClass;
                }
            }

            return hwClass;
        }

        internal static IECRelationshipClass GetLightweightRelationshipClass(IECRelationshipClass hwClass)
        {
            IECRelationshipClass lwClass = null;
            IECSchema lwSchema = ModelLightweightSchema.GetFromHeavyweight(hwClass.Schema);
            if (lwSchema != null)
            {
                lwClass = lwSchema.GetClass(hwClass.Name) as IECRelationshipClass;
            }

            return lwClass;
        }

        /// <summary>
        /// Given an Lightweight relationship instance returns its Heavyweight equivalent
        /// </summary>
        /// <param name="lwInstance">Lightweight relationship instance.</param>
        /// <param name="lwToPersistenceInstancesMap">dictionary that maps between a Heavyweight instance (value) and a Lightweight instance (key).</param>
        /// <param name="firstLevel">Flag to indicate if this transform is occuring as part of ordered relationships pre-transform logic or not</param>
        internal static IECRelationshipInstance GetHeavyweightRelationshipInstance(IECRelationshipInstance lwInstance, IDictionary<IECInstance, IECInstance> lwToPersistenceInstancesMap, bool firstLevel)
        {
            IECInstance existingHWInstance = null;
            IECRelationshipInstance hwInstance = null;
            if (lwToPersistenceInstancesMap.TryGetValue(lwInstance, out existingHWInstance))
            {
                hwInstance = existingHWInstance as IECRelationshipInstance;
            }
            else
            {
                hwInstance = new ECRelationshipInstance(GetHeavyweightRelationshipClass(lwInstance.ClassDefinition as IECRelationshipClass));
                // The new instance is added to the map before its ends and order ids are filled
                // in. When the ordered-list recursion below reaches this relationship again, it
                // gets the same object instead of looping or creating a duplicate.
                lwToPersistenceInstancesMap.Add(lwInstance, hwInstance);

                CopyPropertyValues(hwInstance, lwInstance);

                // The source key is built the same way as the heavyweight class lookup.
                IECClass sourceClass = (lwInstance.Source.ClassDefinition as ModelLightweightClass).GetHeavyweightClassFromInstance(lwInstance.Source as LightweightInstance);
                ECKey sourceKey = new ECKey(sourceClass.Schema.Name, sourceClass.Name, lwInstance.Source.InstanceId);

                //Find heavyweight form of source object
                IECInstance hwSource = null;
                if (!lwToPersistenceInstancesMap.TryGetValue(lwInstance.Source, out hwSource))
                {
                    hwSource = GetHeavyweightInstance(lwInstance.Source as LightweightInstance);
                    lwToPersistenceInstancesMap.Add(lwInstance.Source, hwSource);
                }

                IECInstance hwTarget = null;
                if (!lwToPersistenceInstancesMap.TryGetValue(lwInstance.Target, out hwTarget))
                {
                    hwTarget = GetHeavyweightInstance(lwInstance.Target as LightweightInstance);
                    lwToPersistenceInstancesMap.Add(lwInstance.Target, hwTarget);
                }

                hwInstance.Source = hwSource;
                hwInstance.Target = hwTarget;

                hwInstance.InstanceId = lwInstance.InstanceId;

                // Order ids exist only for ordered relationships; either end may have none, and
                // then no order id is written for it.
                OrderIdHolder FirstOrderId = Objects.Engine.ObjectSpace.GetOrderId(lwInstance, OrderedECRelationshipHelper.OrderEnd.First);
                OrderIdHolder SecondOrderId = Objects.Engine.ObjectSpace.GetOrderId(lwInstance, OrderedECRelationshipHelper.OrderEnd.Second);
                if (FirstOrderId != null)
                {
                    OrderedECRelationshipHelper.SetRelationshipOrderId(hwInstance, FirstOrderId.OrderId, OrderedECRelationshipHelper.OrderEnd.First);
                }
                if (SecondOrderId != null)
                {
                    OrderedECRelationshipHelper.SetRelationshipOrderId(hwInstance, SecondOrderId.OrderId, OrderedECRelationshipHelper.OrderEnd.Second);
                }
            }
            // only do following dependency logic on first level as the relationship linked list will contain an entry for each instance on the other end of specific OrderEnd (instead of just next instance)
            if (firstLevel)
            {
                IECRelationshipInstance NextFirst = OrderedECRelationshipHelper.GetNextRelationshipInstance(lwInstance, OrderedECRelationshipHelper.OrderEnd.First);
                if (NextFirst != null)
                {
                    OrderedECRelationshipHelper.SetNextRelationshipInstance(hwInstance, GetHeavyweightRelationshipInstance(NextFirst, lwToPersistenceInstancesMap, false), OrderedECRelationshipHelper.OrderEnd.First);
                }
                IECRelationshipInstance NextSecond = OrderedECRelationshipHelper.GetNextRelationshipInstance(lwInstance, OrderedECRelationshipHelper.OrderEnd.Second);
                if (NextSecond != null)
                {
                    OrderedECRelationshipHelper.SetNextRelationshipInstance(hwInstance, GetHeavyweightRelationshipInstance(NextSecond, lwToPersistenceInstancesMap, false), OrderedECRelationshipHelper.OrderEnd.Second);
                }
            }

            return hwInstance;
        }

        /// <summary>
        /// Given a Heavyweight relationship instance returns its Lightweight equivalent
        /// </summary>
        /// <param name="hwInstance">Heavyweight relationship instance.</param>
        internal static IECRelationshipInstance GetLightweightRelationshipInstance(IECRelationshipInstance hwInstance)
        {

            // Assumes the relationship class maps to a lightweight class; the ends convert to null
            // when their classes do not map.
            IECRelationshipInstance lwInstance = GetFromHeavyweight(hwInstance.ClassDefinition as IECRelationshipClass).CreateInstance() as IECRelationshipInstance;

            CopyPropertyValues(lwInstance, hwInstance);
            lwInstance.InstanceId = hwInstance.InstanceId;

            lwInstance.Source = GetLightweightInstance(hwInstance.Source);
            lwInstance.Target = GetLightweightInstance(hwInstance.Target);
            return lwInstance;
        }

        /// <summary>
        /// Builds or reuses the heavyweight class named like this class in the given schema.
        /// Heavyweight base classes are produced first from the schema of the same kind, so the
        /// inheritance chain stays within one kind of schema.
        /// </summary>
        IECClass BuildHeavyweightClass(IECSchema schema, bool canBeNative)
        {
            try
            {
                if (ModelLightweightSchema.Log.IsDebugEnabled)
                {
                    ModelLightweightSchema.Log.Indent();
                    ModelLightweightSchema.Log.debug(
                        "START: BuildHeavyweightClass [{0}:{1}] / CBN: {2}"
                        , schema.Name, Name, canBeNative);
                }
                List<IECClass> baseHwClasses = new List<IECClass>();
                ModelLightweightSchema thisLwSchema = Schema as ModelLightweightSchema;
                // Explicit is the default when the schema matches none of the four kinds.
                SchemaType thisSchemaType = SchemaType.Explicit;
                if (thisLwSchema.HeavyweightSchemaForExplicitClasses.Schema == schema)
                {
                    thisSchemaType = SchemaType.Explicit;
                }
                else if (thisLwSchema.HeavyweightSchemaForImplicitClasses.Schema == schema)
                {
                    thisSchemaType = SchemaType.Implicit;
                }
                else if (thisLwSchema.HeavyweightSchemaForImplicitBaseClasses.Schema == schema)
                {
                    thisSchemaType = SchemaType.ImplicitBase;
                }
                else if (thisLwSchema.HeavyweightSchemaForNativeEquivalentClasses.Schema == schema)
                {
                    thisSchemaType = SchemaType.NativeEquivalent;
                }
                if (BaseClasses != null)
                {
                    foreach (IECClass baseClass in BaseClasses)
                    {
                        // Each base class is promoted into its own heavyweight schemas before
                        // being looked up, so GetClass below finds it.
                        ModelLightweightClass baseLwClass = baseClass as ModelLightweightClass;
                        ModelLightweightSchema baseLwSchema = baseLwClass.Schema as ModelLightweightSchema;
                        if (baseLwClass != null)
                        {
                            baseLwSchema.AddHeavyweightClass(baseLwClass, canBeNative);
                        }
                        switch (thisSchemaType)
                        {
                            case SchemaType.Explicit:
                                baseHwClasses.Add(baseLwSchema.HeavyweightSchemaForExplicitClasses.Schema.GetClass(baseLwClass.Name));
                                break;
                            case SchemaType.Implicit:
                                {
                                    // For implicit schemas the base comes from the base's implicit
                                    // schema when it has a class there, otherwise from its
                                    // implicit-base schema.
                                    IECClass explicitBase = baseLwSchema.HeavyweightSchemaForImplicitClasses.Schema.GetClass(baseLwClass.Name);
                                    if (explicitBase != null)
                                        baseHwClasses.Add(explicitBase);
                                    else
                                        baseHwClasses.Add(baseLwSchema.HeavyweightSchemaForImplicitBaseClasses.Schema.GetClass(baseLwClass.Name));
                                    break;
                                }
                            case SchemaType.ImplicitBase:
                                baseHwClasses.Add(baseLwSchema.HeavyweightSchemaForImplicitBaseClasses.Schema.GetClass(baseLwClass.Name));
                                break;
                            case SchemaType.NativeEquivalent:
                                baseHwClasses.Add(baseLwSchema.HeavyweightSchemaForNativeEquivalentClasses.Schema.GetClass(baseLwClass.Name));
                                break;
                        }
                    }
                }

                // Create the heavyweight class
                IECClass class_ = schema.GetClass(Name);
                // An existing class with this name is reused without its properties or attributes
                // being copied again.
                if (class_ == null)
                {
                    class_ = new ECClass(Name);
                    class_.DisplayLabel = DisplayLabel;
                    class_.Description = Description;
                    class_.IsStruct = IsStruct;
                    class_.IsDomainClass = IsDomainClass;
                    class_.IsCustomAttribute = IsCustomAttribute;


                    ModelLightweightSchema.AddProperties(this, class_);
                    ModelLightweightSchema.AddCustomAttributes(this, class_);
                    foreach (string name in ExtendedData.Keys)
                    {
                        class_.ExtendedDataValueSetter.Add(name, ExtendedData.GetValueAs<object>(name));
                    }

                    // The class is added to the schema only once its properties, custom attributes
                    // and extended data are set.
                    schema.AddClass(class_);

                }

                // Base classes are added whether the class is new or reused, so an existing class
                // also gets the current heavyweight bases.
                foreach (IECClass cl in baseHwClasses)
                {
                    class_.AddBaseClass(cl);
                }



                return class_;
            }
            finally
            {
                if (ModelLightweightSchema.Log.IsDebugEnabled)
                {
                    ModelLightweightSchema.Log.debug("END: BuildHeavyweightClass");
                    ModelLightweightSchema.Log.Unindent();
                }
            }
        }

        /// <summary>
        /// Used to add HW classes to HW schemas. HW class may be new or existing already.
        /// Operation is performed only once: HW classes are promoted to ModelLightwieghtSchema
        /// accordingly with the shared classes rule. I.E. an already promoted class will not change schema.
        /// </summary>
        /// <param name="schema"></param>
        /// <param name="canBeNative">whether a native HW schema can contain the class or not</param>
        internal IECClass CreateHeavyweightClassInSchema(ModelLightweightSchema.HeavyweightSchemaInfo schema, bool canBeNative)
        {
            if (ModelLightweightSchema.Log.IsDebugEnabled)
            {
                ModelLightweightSchema.Log.Indent();
                ModelLightweightSchema.Log.debug(
                    "START: CreateHeavyweightInSchema [{0}:{1}] / CBN: {2}"
                    , schema.SchemaName, Name, canBeNative);
            }
            // only implicit classes are related with schemas.
            // the implicit classes are allways implicit schemas in relation
            // with explicit classes, explicit classes are allways related with native schemas.
            if (m_hwClass == null)
            {
                if (ModelLightweightSchema.HeavyweightSchemaInfo.SchemaInfoType.Schema == schema.Type)
                {
                    m_hwClass = BuildHeavyweightClass(schema.Schema, canBeNative);
                }
                else
                {
                    m_hwClass = schema.Schema.GetClass(Name);
                }
            }

            if (ModelLightweightSchema.Log.IsDebugEnabled)
            {
                ModelLightweightSchema.Log.debug("END: CreateHeavyweightInSchema");
                ModelLightweightSchema.Log.Unindent();
            }

            return m_hwClass;
        }
        /// <summary>
        /// Used to add HW classes to HW native schemas. HW class may be new or existing already.
        /// Operation is performed only once: HW classes are promoted to ModelLightwieghtSchema
        /// accordingly with the shared classes rule. I.E. an already promoted class will not change schema.
        /// </summary>
        /// <param name="schema"></param>
        /// <param name="canBeNative"></param>
        internal IECClass CreateHeavyweightNativeEquivalentSchema(ModelLightweightSchema.HeavyweightSchemaInfo schema, bool canBeNative)
        {
            // only implicit classes are related with schemas.
            // the implicit classes are allways implicit schemas in relation
            // with explicit classes, explicit classes are allways related with native schemas.
            if (m_hwClassEq == null)
            {
                if (ModelLightweightSchema.Log.IsDebugEnabled)
                {
                    ModelLightweightSchema.Log.Indent();
                    ModelLightweightSchema.Log.debug(
                        "START: CreateHeavyweightNativeEquivalentSchema [{0}:{1}] / CBN: {2}"
                        , schema.SchemaName, Name, canBeNative);
                }

                if (ModelLightweightSchema.HeavyweightSchemaInfo.SchemaInfoType.Schema == schema.Type)
                {
                    m_hwClassEq = BuildHeavyweightClass(schema.Schema, canBeNative);
                }
                else
                {
                    m_hwClassEq = schema.Schema.GetClass(Name);
                }
                if (ModelLightweightSchema.Log.IsDebugEnabled)
                {
                    ModelLightweightSchema.Log.debug("END: CreateHeavyweightNativeEquivalentSchema");
                    ModelLightweightSchema.Log.Unindent();
                }

                // A native schema must have always native classes. if this class is in a native schema,
                //  it HW BCs will also be native.
                if (canBeNative && (ModelLightweightSchema.HeavyweightSchemaInfo.SchemaInfoType.Schema == schema.Type)
                    && HasBaseClasses)
                {
                    // The schema should be part of a link to the DB
                    foreach (IECClass baseClass in BaseClasses)
                    {
                        var baseType = baseClass as ModelLightweightClass;
                        if (baseType != null)
                        {
                            ModelLightweightSchema baseSchema = baseType.Schema as ModelLightweightSchema;
                            // Always passes true for canBeNative, so the whole base chain is
                            // treated as native-capable.
                            baseType.CreateHeavyweightNativeEquivalentSchema(baseSchema.HeavyweightSchemaForNativeEquivalentClasses, true);

                        }
                    }
                }
            }

            return m_hwClassEq;
        }

        /// <summary>
        /// Chooses the setter from the descriptor in this priority: named target, then target with
        /// properties, then an implicit enumerable, then the plain holder or list. Cardinality one
        /// picks the holder form of each kind. The cast for multiple cardinality throws when the
        /// value has the wrong type, while the holder casts with as pass null.
        /// </summary>
        internal void SetList(object obj, object list, Engine.DirectedRelationshipDescriptor relDescr)
        {
            if (obj == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
            }
            DirectedRelationship relation = relDescr.DirectedRelationship;
            if (relDescr.IsTargetNamed)
            {
                if (relDescr.IsRelatedCarinalityOne)
                {
                    SetNamedObjectHolder(obj, relation, list as INamedObjectHolder);
                }
                else
                {
                    SetNamedObjectList(obj, relation, (INamedList)list);
                }
            }
            else if (relDescr.HasTargetProperties)
            {
                if (relDescr.IsRelatedCarinalityOne)
                {
                    SetObjectHolderWithProperties(obj, relation, list as IObjectHolderWithProperties);
                }
                else
                {
                    SetObjectListWithProperties(obj, relation, (IListWithProperties)list);
                }
            }
            else if (relDescr.IsRelatedCarinalityOne)
            {
                // An implicit relation with an enumerable callback takes an IList even at
                // cardinality one, so the value must then be a list and not a holder.
                if (HasEnumerableForImplicitRelation(relDescr))
                {
                    SetObjectEnumerable(obj, relation, (IList)list);
                }
                else
                {
                    SetObjectHolder(obj, relation, list as IObjectHolder);
                }
            }
            else
            {
                if (HasEnumerableForImplicitRelation(relDescr))
                {
                    SetObjectEnumerable(obj, relation, (IList)list);
                }
                else
                {
                    SetObjectList(obj, relation, (IList)list);
                }
            }
        }

        /// <summary>
        /// Identifies which of the four heavyweight schemas of a lightweight schema a class is
        /// being built in; base classes are taken from the schema of the same kind.
        /// </summary>
        private enum SchemaType
        {
            Explicit,
            Implicit,
            NativeEquivalent,
            ImplicitBase
        };

        /// <summary>
        /// Sets the class CLR attributes on a class.
        /// </summary>
        /// <param name="ecClass">The EC class.</param>
        /// <param name="clrClass">The CLR class.</param>
        /// <exception cref="System.ArgumentNullException">
        /// ecClass
        /// or
        /// clrClass
        /// </exception>
        public static void SetClassAttributes(IECClass ecClass, string clrClass)
        {
            if (ecClass == null)
            {
                throw new ArgumentNullException("ecClass");
            }

            if (clrClass == null)
            {
                throw new ArgumentNullException("clrClass");
            }

            // The custom attribute instance is created fresh each time from the ECClass extension
            // class, with CLRClass as its only set value.
            IECInstance ca = SchemaFactory.GetInstance().ECClassExtensionClass.CreateInstance();
            ca["CLRClass"].NativeValue = clrClass;
            ecClass.SetCustomAttribute(ca);
        }

        /// <summary>
        /// Records the CLR type's full name as a class custom attribute. An abstract CLR type also
        /// makes the class non-domain, so it cannot be instantiated as a domain object.
        /// </summary>
        private static void SetClassAttributes(IECClass ecClass, Type clrType)
        {
            SetClassAttributes(ecClass, clrType.FullName);
            if (clrType.IsAbstract)
            {
                ecClass.IsDomainClass = false;
            }
        }




        /// <summary>
        /// Gets the relationship object after the relationship class has been configured.
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The relation.</param>
        internal object GetRelationship(object instance, DirectedRelationship relation)
        {
            if (relation == null)
            {
                throw new ArgumentNullException("relation");
            }
            Engine.DirectedRelationshipDescriptor relDisc = GetDirectedRelationshipDescriptor(relation);

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            object relationshipObject = null;
            if (trueClass != null)
            {
                relationshipObject = trueClass.GetRelationshipObject(instance, relation);
                if (relationshipObject == null && !trueClass.HasEnumerableForImplicitRelation(relDisc))
                {
                    // The relation is removed before being added again because Dictionary.Add
                    // throws on a key that is already present.
                    m_relationshipDelegates.Remove(relation);
                    m_relationshipDelegates.Add(relation, null);
                }
            }

            return relationshipObject;
        }

        /// <summary>
        /// Gets the relationship holder object.
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The relation.</param>
        /// <exception cref="System.ArgumentNullException">
        /// relation
        /// </exception>
        internal IObjectHolder GetRelationshipHolder(object instance, DirectedRelationship relation)
        {
            if (relation == null)
            {
                throw new ArgumentNullException("relation");
            }

            IObjectHolder holder = null;

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            if (trueClass != null)
            {
                holder = trueClass.GetRelationshipHolderObject(instance, relation);
            }
            return holder;
        }

        /// <summary>
        /// Gets the relationship list.
        /// </summary>
        /// <param name="instance">The instance.</param>
        /// <param name="relation">The relation.</param>
        /// <exception cref="System.ArgumentNullException">
        /// relation
        /// </exception>
        internal IList GetRelationshipList(object instance, DirectedRelationship relation)
        {
            if (relation == null)
            {
                throw new ArgumentNullException("relation");
            }
            IList list = null;

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            if (trueClass != null)
            {
                list = trueClass.GetRelationshipListObject(instance, relation);
            }

            return list;
        }

        /// <summary>
        /// The result per relation is cached because it requires creating a full instance of this
        /// class; the instance is used only for the check. A class whose factory throws, such as an
        /// abstract class, fails here.
        /// </summary>
        internal bool ReferenceRelationship(DirectedRelationship relation)
        {
            // optimization, because creation of an instance is very expensive
            if (m_referenceRel == null)
            {
                m_referenceRel = new Dictionary<DirectedRelationship, bool>();
            }
            bool isReferenced = false;
            if (!m_referenceRel.TryGetValue(relation, out isReferenced))
            {
                object instance = ((LightweightInstance)CreateInstance()).InstanceData;
                isReferenced = ReferenceRelationship(relation, instance);
                m_referenceRel.Add(relation, isReferenced);
            }
            return isReferenced;

        }

        /// <param name="instance"></param>
        /// <param name="relation"></param>
        /// <param name="list"></param>
        /// <exception cref="System.ArgumentNullException">
        /// relation
        /// </exception>
        internal void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            if (relation == null)
            {
                throw new ArgumentNullException("relation");
            }
            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            if (trueClass != null)
            {
                trueClass.SetObjectListObject(instance, relation, list);
            }
        }

        /// <summary>
        /// Determines whether [has enumerable for implicit relation] [the specified relation].
        /// </summary>
        /// <param name="rel">The relation.</param>
        internal bool HasEnumerableForImplicitRelation(DirectedRelationship rel)
        {
            return HasEnumerableForImplicitRelation(GetDirectedRelationshipDescriptor(rel));
        }

        /// <summary>
        /// Explicit relations never use the enumerable path, and neither does a relation already
        /// marked as having no owner.
        /// </summary>
        internal bool HasEnumerableForImplicitRelation(Engine.DirectedRelationshipDescriptor relDescr)
        {
            if (!relDescr.IsImplicit)
            {
                return false;
            }

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relDescr.DirectedRelationship);
            if (trueClass == null)
            {
                return false;
            }
            return trueClass.HasEnumerable(relDescr.DirectedRelationship);

        }

        /// <param name="instance"></param>
        /// <param name="relation"></param>
        /// <param name="list"></param>
        /// <exception cref="System.ArgumentNullException">
        /// relation
        /// </exception>
        internal void SetObjectEnumerable(object instance, DirectedRelationship relation, IList list)
        {
            if (relation == null)
            {
                throw new ArgumentNullException("relation");
            }

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            if (trueClass != null)
            {
                trueClass.SetObjectEnumerableObject(instance, relation, list);
            }




        }

        /// <param name="instance"></param>
        /// <param name="relation"></param>
        /// <param name="list"></param>
        /// <exception cref="System.ArgumentNullException">
        /// relation
        /// </exception>
        internal void SetObjectListWithProperties(object instance, DirectedRelationship relation, IListWithProperties list)
        {
            if (relation == null)
            {
                throw new ArgumentNullException("relation");
            }

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            if (trueClass != null)
            {
                trueClass.SetObjectListWithPropertiesObject(instance, relation, list);
            }
        }

        /// <param name="instance"></param>
        /// <param name="relation"></param>
        /// <param name="list"></param>
        /// <exception cref="System.ArgumentNullException">
        /// relation
        /// </exception>
        internal void SetNamedObjectList(object instance, DirectedRelationship relation, INamedList list)
        {
            if (relation == null)
            {
                throw new ArgumentNullException("relation");
            }

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            if (trueClass != null)
            {
                trueClass.SetNamedObjectListObject(instance, relation, list);
            }
        }

        /// <param name="instance"></param>
        /// <param name="relation"></param>
        /// <param name="holder"></param>
        /// <exception cref="System.ArgumentNullException">
        /// relation
        /// </exception>
        internal void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation == null)
            {
                throw new ArgumentNullException("relation");
            }

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            if (trueClass != null)
            {
                trueClass.SetObjectHolderObject(instance, relation, holder);
            }
        }

        /// <param name="instance"></param>
        /// <param name="relation"></param>
        /// <param name="holder"></param>
        /// <exception cref="System.ArgumentNullException">
        /// relation
        /// </exception>
        internal void SetObjectHolderWithProperties(object instance, DirectedRelationship relation, IObjectHolderWithProperties holder)
        {
            if (relation == null)
            {
                throw new ArgumentNullException("relation");
            }

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            if (trueClass != null)
            {
                trueClass.SetObjectHolderWithPropertiesObject(instance, relation, holder);
            }
        }

        /// <param name="instance"></param>
        /// <param name="relation"></param>
        /// <param name="holder"></param>
        /// <exception cref="System.ArgumentNullException">
        /// relation
        /// </exception>
        internal void SetNamedObjectHolder(object instance, DirectedRelationship relation, INamedObjectHolder holder)
        {
            if (relation == null)
            {
                throw new ArgumentNullException("relation");
            }

            ModelLightweightClass trueClass = GetLightweightClassForRelation(relation);
            if (trueClass != null)
            {
                trueClass.SetNamedObjectHolderObject(instance, relation, holder);
            }
        }

        /// <summary>
        /// Sets the object list delegates: These are used as handlers for getting and setting object in the object space collection.
        /// </summary>
        /// <param name="setDelegate">The set delegate.</param>
        /// <param name="getDelegate">The get delegate.</param>
        public void SetObjectListDelegates(SetObjectListDelegate setDelegate, GetObjectListDelegate getDelegate)
        {
            m_setObjectListDelegate = setDelegate;
            m_getObjectListDelegate = getDelegate;
        }

        /// <summary>
        /// Sets the object enumerable delegates: These are used as handlers for getting and setting object in the object space collection.
        /// </summary>
        /// <param name="setDelegate">The set delegate.</param>
        /// <param name="hasDelegate">The has enumerable delegate.</param>
        public void SetObjectEnumerableDelegates(SetObjectEnumerableDelegate setDelegate, HasEnumerableDelegateForRelationDelegate hasDelegate)
        {
            m_setObjectEnumerableDelegate = setDelegate;
            m_hasEnumerableDelegateForRelationDelegate = hasDelegate;
        }

        /// <summary>
        /// Sets the object list with properties delegates: These are used as handlers for getting and setting object in the object space collection.
        /// </summary>
        /// <param name="setDelegate">The set delegate.</param>
        /// <param name="getDelegate">The get delegate.</param>
        public void SetObjectListWithPropertiesDelegates(SetObjectListWithPropertiesDelegate setDelegate, GetObjectListWithPropertiesDelegate getDelegate)
        {
            m_setObjectListWithPropertiesDelegate = setDelegate;
            m_getObjectListWithPropertiesDelegate = getDelegate;
        }


        /// <summary>
        /// Sets the named object list delegates: These are used as handlers for getting and setting object in the object space collection.
        /// </summary>
        /// <param name="setDelegate">The set delegate.</param>
        /// <param name="getDelegate">The get delegate.</param>
        public void SetNamedObjectListDelegates(SetNamedObjectListDelegate setDelegate, GetNamedObjectListDelegate getDelegate)
        {
            m_setNamedObjectListDelegate = setDelegate;
            m_getNamedObjectListDelegate = getDelegate;
        }


        /// <summary>
        /// Sets the named object holder delegates: These are used as handlers for getting and setting object in the object space collection.
        /// </summary>
        /// <param name="setDelegate">The set delegate.</param>
        /// <param name="getDelegate">The get delegate.</param>
        public void SetNamedObjectHolderDelegates(SetNamedObjectHolderDelegate setDelegate, GetNamedObjectHolderDelegate getDelegate)
        {
            m_setNamedObjectHolderDelegate = setDelegate;
            m_getNamedObjectHolderDelegate = getDelegate;
        }

        /// <summary>
        /// Sets the object holder with properties delegates: These are used as handlers for getting and setting object in the object space collection.
        /// </summary>
        /// <param name="setDelegate">The set delegate.</param>
        /// <param name="getDelegate">The get delegate.</param>
        public void SetObjectHolderWithPropertiesDelegates(SetObjectHolderWithPropertiesDelegate setDelegate, GetObjectHolderWithPropertiesDelegate getDelegate)
        {
            m_setObjectHolderWithPropertiesDelegate = setDelegate;
            m_getObjectHolderWithPropertiesDelegate = getDelegate;
        }


        /// <summary>
        /// Sets the object holder delegates: These are used as handlers for getting and setting object in the object space collection.
        /// </summary>
        /// <param name="setDelegate">The set delegate.</param>
        /// <param name="getDelegate">The get delegate.</param>
        public void SetObjectHolderDelegates(SetObjectHolderDelegate setDelegate, GetObjectHolderDelegate getDelegate)
        {
            m_setObjectHolderDelegate = setDelegate;
            m_getObjectHolderDelegate = getDelegate;
        }


        /// <summary>
        /// set the convert units delegate: This is used to markup distance and rotation units in the extended data.
        /// </summary>
        /// <param name="convertDelegate"></param>
        public void SetConvertUnitsDelegate(ConvertUnitsDelegate convertDelegate)
        {
            m_convertUnitsDelegate = convertDelegate;
        }
        /// <summary>
        /// Gets the convert units delegate: This is used to markup distance and rotation units in the extended data.
        /// </summary>
        public ConvertUnitsDelegate GetConvertUnitsDelegate()
        {
            return m_convertUnitsDelegate;

        }
        /// <summary>
        /// Delegates to the nearest class in the first-base chain that has a get callback; null
        /// when none has one.
        /// </summary>
        internal InstanceIdDescriptor GetInstanceId(object instance)
        {
            ModelLightweightClass trueClass = GetLightweightClassForGetInstanceId();
            if (trueClass != null)
            {
                return trueClass.GetInstanceIdDescriptor(instance);
            }

            return null;
        }

        /// <summary>
        /// Uses the nearest class with a set callback; nothing is stored when no class in the chain
        /// has one.
        /// </summary>
        internal void SetInstanceId(object instance, uint objectSpaceId, string instanceId)
        {
            ModelLightweightClass trueClass = GetLightweightClassForSetInstanceId();
            if (trueClass != null)
            {
                trueClass.SetInstanceIdDescriptor(instance, objectSpaceId, instanceId);
            }
        }

        internal void NullifyInstanceId(object instance)
        {
            ModelLightweightClass trueClass = GetLightweightClassForSetInstanceId();
            if (trueClass != null)
            {
                trueClass.NullifyInstanceIdDescriptor(instance);
            }
        }

        /// <summary>
        /// Sets instance id delegates.
        /// </summary>
        /// <param name="setDelegate">The set delegate.</param>
        /// <param name="getDelegate">The get delegate.</param>
        public void SetInstanceIdDelegates(SetInstanceIdDelegate setDelegate, GetInstanceIdDelegate getDelegate)
        {
            m_setInstanceIdDelegate = setDelegate;
            m_getInstanceIdDelegate = getDelegate;
        }

        /// <summary>
        /// Uses this class's callback, or otherwise the nearest base class that has one; null when
        /// none has a callback. The same first-base fallback applies to the transaction,
        /// persistence, date and dispose methods below.
        /// </summary>
        internal ObjectSnapShot GetSnapshot(object instance)
        {
            if (m_getSnapshotDelegate != null)
            {
                return m_getSnapshotDelegate(instance);
            }
            else if (HasBaseClasses)
            {
                return ((ModelLightweightClass)m_baseClasses[0]).GetSnapshot(instance);
            }
            return null;
        }

        internal void ResetTransactionFlags(object instance)
        {
            if (m_resetTransactionFlagsDelegate != null)
            {
                m_resetTransactionFlagsDelegate(instance);
            }
            else if (HasBaseClasses)
            {
                ((ModelLightweightClass)m_baseClasses[0]).ResetTransactionFlags(instance);
            }
        }

        internal void SetNoECDataFromPersistence(object instance, PersistenceBag noECData)
        {
            if (m_setNoECDataFromPersistenceDelegate != null)
            {
                m_setNoECDataFromPersistenceDelegate(instance, noECData);
            }
            else if (HasBaseClasses)
            {
                ((ModelLightweightClass)m_baseClasses[0]).SetNoECDataFromPersistence(instance, noECData);
            }
        }

        internal void SetDate(object instance, double date)
        {
            if (m_setDateDelegate != null)
            {
                m_setDateDelegate(instance, date);
            }
            else if (HasBaseClasses)
            {
                ((ModelLightweightClass)m_baseClasses[0]).SetDate(instance, date);
            }
        }

        /// <summary>
        /// Unlike the other callbacks, the model tag methods do not fall back to a base class. The
        /// return value tells the caller whether this class itself handled the tag.
        /// </summary>
        internal bool SetModelTag(object instance, uint modelTag)
        {
            if (m_setModelTagDelegate != null)
            {
                m_setModelTagDelegate(instance, modelTag);
                return true;
            }
            return false;
        }

        /// <summary>
        /// modelTag is 0 when false is returned, so 0 alone does not show that a tag exists.
        /// </summary>
        internal bool GetModelTag(object instance, out uint modelTag)
        {
            modelTag = 0;
            if (m_getModelTagDelegate != null)
            {
                modelTag = m_getModelTagDelegate(instance);
                return true;
            }
            return false;
        }

        internal PersistenceBag GetNoECDataToPersistence(object instance)
        {
            if (m_getNoECDataToPersistenceDelegate != null)
            {
                return m_getNoECDataToPersistenceDelegate(instance);
            }
            else if (HasBaseClasses)
            {
                return ((ModelLightweightClass)m_baseClasses[0]).GetNoECDataToPersistence(instance);
            }
            return null;
        }

        internal void Dispose(object instance)
        {
            if (m_disposeDelegate != null)
            {
                m_disposeDelegate(instance);
            }
            else if (HasBaseClasses)
            {
                ((ModelLightweightClass)m_baseClasses[0]).Dispose(instance);
            }
        }

        /// <summary>
        /// A null snapshot means the instance is never reported as changed.
        /// </summary>
        internal bool IsDirty(object instance, ObjectSnapShot snapshot)
        {
            return snapshot != null && snapshot.IsDifferent(instance);
        }

        internal bool IsDifferentForRepresentation(object instance, ObjectSnapShot snapshot)
        {
            return snapshot != null && snapshot.IsDifferentForPresentationSynchronization(instance);
        }

        /// <summary>
        /// Unlike the other callbacks, synchronization runs this class's callback and then every
        /// base class's callback in turn, so each level copies its own part of the state.
        /// </summary>
        internal void SynchronizeInstance(object target, object source)
        {
            if (m_synchronizeInstanceDelegate != null)
            {
                m_synchronizeInstanceDelegate(target, source);
            }
            if (HasBaseClasses)
            {
                ((ModelLightweightClass)m_baseClasses[0]).SynchronizeInstance(target, source);
            }
        }

        /// <summary>
        /// Does nothing when no snapshot was taken.
        /// </summary>
        internal void RestoreFromSnapshot(object instance, ObjectSnapShot snapshot)
        {
            if (snapshot != null)
            {
                snapshot.RestoreObjectFrom(instance);
            }
        }

        /// <summary>
        /// Sets the dirty checking delegates.
        /// </summary>
        /// <param name="getSnapshotDelegate">The get snapshot delegate.</param>
        /// <param name="synchronizeIntanceDelegate">The synchronize intance delegate.</param>
        /// <param name="disposeDelegate">The dispose delegate.</param>
        public void SetDirtyCheckingDelegates(GetSnapshotDelegate getSnapshotDelegate, SynchronizeInstanceDelegate synchronizeIntanceDelegate, DisposeDelegate disposeDelegate)
        {
            m_getSnapshotDelegate = getSnapshotDelegate;
            m_synchronizeInstanceDelegate = synchronizeIntanceDelegate;
            m_disposeDelegate = disposeDelegate;
        }

        /// <summary>
        /// Sets the reset transaction flags delegates.
        /// </summary>
        /// <param name="resetTransactionFlagsDelegate">The reset transaction flags delegate.</param>
        public void SetResetTransactionFlagsDelegates(ResetTransactionFlagsDelegate resetTransactionFlagsDelegate)
        {
            m_resetTransactionFlagsDelegate = resetTransactionFlagsDelegate;
        }

        /// <summary>
        /// Sets persistence delegates: These are used as handlers for setting unmapped data from persistence and getting unmapped data to be persisted
        /// <param name="setNoECDataFrfomPersistenceDelegate">The set NoECData frfom persistence delegate.</param>
        /// <param name="getNoECDataToPersistenceDelegate">The set NoECData to persistence delegate.</param>
        /// </summary>
        public void SetPersistenceDelegates(SetNoECDataFromPersistenceDelegate setNoECDataFrfomPersistenceDelegate, GetNoECDataToPersistenceDelegate getNoECDataToPersistenceDelegate)
        {
            m_setNoECDataFromPersistenceDelegate = setNoECDataFrfomPersistenceDelegate;
            m_getNoECDataToPersistenceDelegate = getNoECDataToPersistenceDelegate;
        }

        /// <param name="setDateDelegate">The set date delegate.</param>
        public void SetDateDelegate(SetDateDelegate setDateDelegate)
        {
            m_setDateDelegate = setDateDelegate;
        }

        /// <summary>
        /// Sets the model tag delegates.
        /// </summary>
        /// <param name="setModelTagDelegate">The set model tag delegate.</param>
        /// <param name="getModelTagDelegate">The get model tag delegate.</param>
        public void SetModelTagDelegates(SetModelTagDelegate setModelTagDelegate, GetModelTagDelegate getModelTagDelegate)
        {
            m_setModelTagDelegate = setModelTagDelegate;
            m_getModelTagDelegate = getModelTagDelegate;
        }

        /// <summary>
        /// Links both ways: this class points at its substitute and the substitute points back.
        /// Heavyweight lookups of unknown derived classes then resolve to the substitute. A null
        /// substitute throws.
        /// </summary>
        internal void SetUnknownSubstituteClass(ModelLightweightClass unknownSubstitute)
        {
            m_unknownSubstitute = unknownSubstitute;
            unknownSubstitute.m_unknownSubstituteOf = this;
        }

        /// <summary>
        /// Returns a ModelLightweightClass for which this class is an unknown substitute
        /// </summary>
        public ModelLightweightClass IsUnknownSubstituteOf
        {
            get { return m_unknownSubstituteOf; }
        }

        internal ModelLightweightClass UnknownSubstitute
        {
            get { return m_unknownSubstitute; }
        }

        /// <summary>
        /// Tries to get the extended data.
        /// </summary>
        /// <typeparam name="Type">The type of the extended data for the object.</typeparam>
        /// <param name="obj">The object.</param>
        /// <param name="data">The data.</param>
        public bool TryGetExtendedData<Type>(object obj, out Type data) where Type : class
        {
            data = default(Type);
            ObjectExtendedDataProxy<Type> proxy = null;
            if (NamedValueAccessor<Type, ObjectExtendedDataProxy<Type>>.TryGetFrom(this, out proxy))
            {
                IObjectExtendedDataProvider<Type> provider = proxy.Data;
                if (provider != null)
                {
                    data = provider.GetExtendedData(obj);
                    return true;
                }
            }
            if (HasBaseClasses)
            {
                return ((ModelLightweightClass)m_baseClasses[0]).TryGetExtendedData<Type>(obj, out data);
            }
            return false;
        }

        /// <summary>
        /// Sets the extended data for specified obj
        /// </summary>
        /// <typeparam name="Type">The type of the extended data for the object.</typeparam>
        /// <param name="obj"></param>
        /// <param name="data"></param>
        public void SetExtendedData<Type>(object obj, Type data) where Type : class
        {
            ObjectExtendedDataProxy<Type> proxy = null;
            if (NamedValueAccessor<Type, ObjectExtendedDataProxy<Type>>.TryGetFrom(this, out proxy))
            {
                IObjectExtendedDataProvider<Type> provider = proxy.Data;
                if (provider != null)
                {
                    provider.SetExtendedData(obj, data);
                    return;
                }
            }
            if (HasBaseClasses)
            {
                ((ModelLightweightClass)m_baseClasses[0]).SetExtendedData<Type>(obj, data);
            }
        }

        /// <summary>
        /// Sets the data provider for object extended data.
        /// </summary>
        /// <typeparam name="Type">The type of the extended data for the object.</typeparam>
        /// <param name="data">The data.</param>
        public void SetExtendedData<Type>(IObjectExtendedDataProvider<Type> data) where Type : class
        {
            NamedValueAccessor<Type, ObjectExtendedDataProxy<Type>>.SetIn(this, new ObjectExtendedDataProxy<Type>(data));
        }
    };
}
