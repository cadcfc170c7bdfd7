/*
 * Wraps an instance id string, optionally with its lightweight class, as the key that identifies
 * objects in an object space. Ids starting with a colon count as persisting; they are taken from
 * InstanceIdPool and compared by reference, while other ids are compared by value. Derived keys
 * are made by prefixing the id to mark deleted, new or indexed entries. The static GetKey builds a
 * key for a domain object and assigns a fresh GUID id to an unpersisted object that has none.
 */
using Bentley.ECObjects.Instance;
using Bentley.EC.Persistence;
using System;
using Bentley.ECObjects.Schema;
using Bentley.Exceptions;
namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Internal class to encapsulate the ECInstanceId of an object.
    /// This class can also allow the encapsultaion of index and type
    /// information that can be part of the ECInstanceId.
    /// </summary>
    internal class ObjectKeyInternal : ObjectKey, IEquatable<ObjectKeyInternal>
    {
        // Special delete key prefix.
        const string DELETEKEY_PREFIX = "DELETED_INSTANCE::";
        // Special new key prefix.
        const string NEWKEY_PREFIX = "NEW_INSTANCE::";
        // String identity value.
        string m_instanceId;
        /// <summary>
        /// Null when the key was built for an unresolved object or from a class that is not a
        /// ModelLightweightClass.
        /// </summary>
        ModelLightweightClass m_ecClass;
        bool m_isPersisting;

        #region Utility

        /// <summary>
        /// Any id whose first character is ':' counts as persisting.
        /// </summary>
        static bool IsPersistingInstanceId(String instanceId)
        {
            return instanceId.StartsWith(":");
        }

        internal bool InstanceIdMatchesPrefix(string prefix)
        {
            return ObjectSpace.InstanceIdMatchesPrefix(m_instanceId, prefix);
        }
        /// <summary>
        /// Construct and internal object key with an optional type.
        /// </summary>
        /// <param name="str">string value with the object key</param>
        /// <param name="ecClass">The type of this instance</param>
        internal ObjectKeyInternal(string str, IECClass ecClass)
        {
            // Persisting ids go through InstanceIdPool because Equals compares them by reference,
            // so every persisting key for the same id has to share the pooled string.
            m_isPersisting = IsPersistingInstanceId(str);

            if (m_isPersisting)
            {
                m_instanceId = InstanceIdPool.GetInstanceId(str);
            }
            else
            {
                m_instanceId = str;
            }

            // The 'as' cast leaves m_ecClass null for any class that is not a
            // ModelLightweightClass.
            m_ecClass = ecClass as ModelLightweightClass;
        }

        /// <summary>
        /// Construct an internal object key for an unresolved object.
        /// </summary>
        /// <param name="str">string value with the object key</param>
        internal ObjectKeyInternal(string str)
        {
            m_isPersisting = IsPersistingInstanceId(str);
            if (m_isPersisting)
            {
                m_instanceId = InstanceIdPool.GetInstanceId(str);
            }
            else
            {
                m_instanceId = str;
            }
            // Unlike the other constructors, this one carries no class and flags the key as
            // unresolved.
            IsUnresolved = true;
        }

        /// <summary>
        /// Construct an internal object key from an ec instance
        /// </summary>
        /// <param name="instance">the ECInstance which holds the instance Id</param>
        internal ObjectKeyInternal(IECInstance instance) : this(instance.InstanceId, instance.ClassDefinition)
        {
            // Non-persisted instances will return "" for InstanceId, but it will be
            // set to something "real" after they are persisted.
        }

        internal ObjectKeyInternal(ObjectSpace objectSpace, InstanceChange record) : this(record.InstanceIdBeforeChange, ObjectSpace.GetLightweightClass(record.ClassOfInstance))
        {
        }

        internal ObjectKeyInternal(ObjectChangeInfo chg) : this(chg.InstanceId, chg.ECClass)
        {
            // Non-persisted instances will return "" for InstanceId, but it will be
            // set to something "real" after they are persisted.
        }

        private static string GetInstanceId(RelationshipChange record, bool onSource)
        {
            return record.GetInstanceId(onSource);
        }

        private static ModelLightweightClass GetLightweightClass(ObjectSpace objectSpace, RelationshipChange record, bool onSource)
        {
            // The class at the chosen end before the change is converted to its lightweight form;
            // a missing class gives a key with no class.
            IECClass cls = onSource ? record.SourceClassBeforeChange : record.TargetClassBeforeChange;
            if (cls == null)
                return null;
            return ModelLightweightClass.GetFromHeavyweight(cls);
        }


        private ObjectKeyInternal(ObjectSpace objectSpace, RelationshipChange record, bool onSource) :
                        this(GetInstanceId(record, onSource), GetLightweightClass(objectSpace, record, onSource))
        {
        }

        internal ModelLightweightClass LWClass
        {
            get
            {
                return m_ecClass;
            }
        }

        public static ObjectKeyInternal GetTargetFromRelationshipChange(ObjectSpace objectSpace, RelationshipChange record)
        {
            return new ObjectKeyInternal(objectSpace, record, false);
        }

        public static ObjectKeyInternal GetSourceFromRelationshipChange(ObjectSpace objectSpace, RelationshipChange record)
        {
            return new ObjectKeyInternal(objectSpace, record, true);
        }

        internal ObjectKeyInternal GetObjectKeyForDeleted()
        {
            // Prefixed ids never start with ':', so the result is non-persisting even when derived
            // from a persisting key; for example, ':17' becomes 'DELETED_INSTANCE:::17'.
            return new ObjectKeyInternal(DELETEKEY_PREFIX + InstanceId, m_ecClass);
        }

        internal ObjectKeyInternal GetObjectKeyForNew()
        {
            return new ObjectKeyInternal(NEWKEY_PREFIX + InstanceId, m_ecClass);
        }


        /// <summary>
        /// For example, index 2 on id 'abc' gives '2::abc', which does not start with ':' and so is
        /// non-persisting.
        /// </summary>
        internal ObjectKeyInternal MakeIndexedKey(int index)
        {
            return new ObjectKeyInternal(index + "::" + InstanceId, m_ecClass);
        }

        internal bool IsPersisting
        {
            get { return m_isPersisting; }
        }
        #endregion

        #region Overrides
        public override string ToString()
        {
            return m_instanceId;
        }

        internal string InstanceId
        {
            get { return m_instanceId; }
        }

        internal string ClassName
        {
            get
            {
                if (m_ecClass != null)
                    return m_ecClass.Name;
                else
                    return null;
            }
        }

        /// <summary>
        /// Determine whether this key is equal to another key.
        /// </summary>
        /// <param name="obj">The object to compare against</param>
        public override bool Equals(object obj)
        {
            // A null argument throws through ThrowingPolicy instead of returning false, while an
            // object that is not a key returns false.
            if (obj == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
            }
            ObjectKeyInternal key = obj as ObjectKeyInternal;
            if (key == null)
                return false;
            // A persisting key and a non-persisting key are never equal, even when their id text
            // matches.
            if (m_isPersisting != key.m_isPersisting)
                return false;
            if (m_isPersisting)
                return object.ReferenceEquals(m_instanceId, key.m_instanceId);
            else
                return m_instanceId == key.m_instanceId;
        }

        /// <summary>
        /// Same comparison rules as Equals(object), but without the null check and type check.
        /// </summary>
        public bool Equals(ObjectKeyInternal other)
        {
            if (m_isPersisting != other.m_isPersisting)
                return false;
            if (m_isPersisting)
                return object.ReferenceEquals(m_instanceId, other.m_instanceId);
            else
                return m_instanceId == other.m_instanceId;
        }

        /// <summary>
        /// Returns the hash code for this instance.
        /// </summary>
        public override int GetHashCode()
        {
            // Hashes the id text, so keys that are equal under either rule get the same hash.
            return m_instanceId.GetHashCode();
        }

        #endregion

        #region Static Methods

        /// <summary>
        /// Create an ObjectKeyInternal from an object.
        /// </summary>
        public static ObjectKeyInternal GetKey(object obj, ObjectSpace objectSpace, bool isPersisted, bool checkSameObjectSpace, bool allowDeleted)
        {
            if (obj == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("obj"));
            }
            object domainObject = obj;
            DomainObjectController ctrl = obj as DomainObjectController;
            // Controllers are unwrapped to their domain object, whose mapped class provides any
            // stored id.
            if (ctrl != null)
            {
                domainObject = ctrl.DomainObject;
            }
            ModelLightweightClass ecClass = objectSpace.Context.Mapper.GetECClass(domainObject.GetType());
            string instanceId = null;
            InstanceIdDescriptor idd = ecClass.GetInstanceId(domainObject);
            if (idd != null)
            {
                if (checkSameObjectSpace)
                {
                    // With checkSameObjectSpace set, an id recorded for another object space
                    // throws.
                    if (idd.ObjectSpaceId != objectSpace.ID)
                    {
                        throw ThrowingPolicy.Apply(new InvalidOperationException("Object does not belong to this objectspace."));
                    }
                }
                instanceId = idd.InstanceID;
            }
            if (instanceId == null)
            {
                // An object without an id gets a new GUID, which is written back through its class
                // so later calls yield the same key. If isPersisted is true, the missing id throws
                // instead.
                if (!isPersisted)
                {
                    instanceId = Guid.NewGuid().ToString();
                    if (ecClass != null)
                    {
                        ecClass.SetInstanceId(domainObject, objectSpace.ID, instanceId);
                    }
                }
                else
                {
                    throw ThrowingPolicy.Apply(new ECPersistenceProviderException.CLRPersistedInstanceWithInstanceIdNotDefined(obj));
                }
            }
            if (!allowDeleted)
            {
                // A deleted id throws unless the object space suppresses exceptions, in which case
                // the deleted key is still returned.
                if (instanceId.Contains(DELETEKEY_PREFIX))
                {
                    if (!objectSpace.SuppressExceptions)
                    {
                        throw new Exception("You tried to access to a deleted object.");
                    }
                }
            }
            return new ObjectKeyInternal(instanceId, ecClass);
        }

        /// <summary>
        /// Treats the object as not persisted, so a missing id is generated, and refuses deleted
        /// ids.
        /// </summary>
        public static ObjectKeyInternal GetKey(object obj, ObjectSpace objectSpace, bool checkSameObjectSpace)
        {
            return GetKey(obj, objectSpace, false, checkSameObjectSpace, false);
        }

        public static bool IsDeletedInstanceId(string instanceId)
        {
            if (instanceId == null)
            {
                throw ThrowingPolicy.Apply(new ArgumentNullException("instanceId"));
            }
            // This is a substring test, so the prefix counts anywhere in the id; for example,
            // '2::DELETED_INSTANCE:::17', an indexed key of a deleted one, is detected.
            return instanceId.Contains(DELETEKEY_PREFIX);
        }
        #endregion

        #region Misc
        public bool IsDeletedOrNew
        {
            // Substring tests, so keys derived from deleted or new keys, such as indexed ones,
            // also count.
            get { return InstanceId.Contains(ObjectKeyInternal.DELETEKEY_PREFIX) || InstanceId.Contains(ObjectKeyInternal.NEWKEY_PREFIX); }
        }
        #endregion
    }
}
