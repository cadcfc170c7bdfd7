/*
 * Keeps a shared registry of ObjectSpaces keyed by their uint ID, reached through Instance. Spaces
 * enter with Add and leave with Dispose. The other lookups resolve an arbitrary object to its
 * owning space by mapping its runtime type to an ECClass, reading the instance-id descriptor's
 * ObjectSpaceId and finding that ID here, then hand the work to that space.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace Bentley.RalmeNo.Objects.Engine
    {
    /// <summary>
    /// This class adds an ObjectSpace to a Dictionary collection mapping IDs to ObjectSpaces.
    /// </summary>
    internal class ObjectSpacesDictionary : IEnumerable<ObjectSpace>
        {
        private IDictionary<uint, ObjectSpace> m_objectSpaces = new Dictionary<uint, ObjectSpace>();

        private static ObjectSpacesDictionary s_instance;
        /// <summary>
        /// Created on the first get and reused afterwards, so every caller shares one dictionary.
        /// </summary>
        public static ObjectSpacesDictionary Instance
            {
            get
                {
                if (s_instance == null)
                    s_instance = new ObjectSpacesDictionary();
                return s_instance;
                }
            }

        /// <summary>
        /// Adds an ObjectSpace
        /// </summary>
        /// <param name="objectSpace">new object space</param>
        public void Add (ObjectSpace objectSpace)
            {
            // Dictionary.Add throws ArgumentException when the ID is already registered, so IDs
            // must be unique while registered.
            m_objectSpaces.Add (objectSpace.ID, objectSpace);
            }

        internal void Dispose (ObjectSpace objectSpace)
            {
            // Disposing a space twice, or one never added, finds no key and throws the
            // policy-wrapped exception.
            if (m_objectSpaces.ContainsKey (objectSpace.ID))
                m_objectSpaces.Remove (objectSpace.ID);
            else
                throw Bentley.Exceptions.ThrowingPolicy.Apply (new SystemException ("Isolated ObjectSpace was already disposed."));
            }

        internal void GetDependent (object obj, DependentObjectsGatherer gatherer)
            {
            if (obj == null)
                return;

            DependentObjectsFilter filter = gatherer.Filter;

            var ecClass = ClassMapper.Instance.GetECClass (obj.GetType ());
            if (ecClass == null)
                return;

            InstanceIdDescriptor descriptor = ecClass.GetInstanceId (obj);
            ObjectSpace objSpace;
            // A null descriptor or an unregistered ObjectSpaceId leaves the gatherer untouched.
            if (descriptor != null && m_objectSpaces.TryGetValue (descriptor.ObjectSpaceId, out objSpace))
                objSpace.GetRelatedObjects (obj, filter, gatherer);
            }

        internal void OnRootChanges (object obj)
            {
            // Unlike GetDependent, obj is dereferenced without a null check, so callers must pass
            // a non-null object.
            var ecClass = ClassMapper.Instance.GetECClass (obj.GetType ());
            if (ecClass == null)
                return;

            InstanceIdDescriptor descriptor = ecClass.GetInstanceId (obj);
            ObjectSpace objSpace;
            if (descriptor != null && m_objectSpaces.TryGetValue (descriptor.ObjectSpaceId, out objSpace))
                {
                // The raw instance ID becomes an object key and is qualified by the owning space
                // before its data broker is notified.
                var qualifiedInstanceId = objSpace.GetQualifiedInstanceId(new QualifiedInstanceKeyHolder(InstanceIdHelper.GetObjectKey(descriptor.InstanceID), null));
                objSpace.DataConnection.ObjectSpaceDataBroker.OnRootChangesInternal(qualifiedInstanceId);
                }
            }

        internal ObjectSpace GetById (uint id)
            {
            ObjectSpace result = null;
            // Yields null for an unregistered ID, including one already disposed.
            m_objectSpaces.TryGetValue (id, out result);
            return result;
            }

        #region IEnumerable Members

        IEnumerator<ObjectSpace> IEnumerable<ObjectSpace>.GetEnumerator ()
            {
            return m_objectSpaces.Values.GetEnumerator ();
            }

        IEnumerator IEnumerable.GetEnumerator ()
            {
            return m_objectSpaces.Values.GetEnumerator ();
            }

        #endregion
        }
    }
