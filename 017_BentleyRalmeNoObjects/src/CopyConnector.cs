using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.Exceptions;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Reconnects references amoung copied objects
    /// </summary>
    public class CopyConnector
    {
        /// <summary>
        /// Container for lists waiting for connection of referenced objects
        /// </summary>
        private class ReferencingList
        {
            /// <summary>
            /// Constructor for referencing lists
            /// </summary>
            /// <param name="fieldInfo"> field reference to target list in target object </param>
            /// <param name="target"> target reference holder </param>
            /// <param name="list"> source list </param>
            public ReferencingList(FieldInfo fieldInfo, object target, IList list)
            {
                m_fieldInfo = fieldInfo;
                m_target = target;
                m_list = list;
            }

            /// <summary>
            /// Returns the list of source objects referenced by the target list
            /// </summary>
            public IList List
            {
                get
                {
                    return m_list;
                }
            }

            /// <summary>
            /// Returns the target list 
            /// </summary>
            /// <returns></returns>
            public IList GetTargetList()
            {
                return m_fieldInfo.GetValue(m_target) as IList;
            }

            /// <summary>
            /// Returns the target object
            /// </summary>
            public object Target
            {
                get
                {
                    return m_target;
                }
            }

            /// <summary>
            /// Reference to target list in target object
            /// </summary>
            private FieldInfo m_fieldInfo;

            /// <summary>
            /// Target reference holder
            /// </summary>
            private object m_target;

            /// <summary>
            /// Source list
            /// </summary>
            private IList m_list;
        }

        /// <summary>
        /// Container for lists with properties waiting for connection of referenced objects
        /// </summary>
        private class ReferencingWithPropertiesList
        {
            /// <summary>
            /// Constructor for referencing lists
            /// </summary>
            /// <param name="fieldInfo"> field reference to target list in target object </param>
            /// <param name="target"> target reference holder </param>
            /// <param name="list"> source list </param>
            public ReferencingWithPropertiesList(FieldInfo fieldInfo, object target, IListWithProperties list)
            {
                m_fieldInfo = fieldInfo;
                m_target = target;
                m_list = list;
            }

            /// <summary>
            /// Returns the list of source objects referenced by the target list
            /// </summary>
            public IListWithProperties List
            {
                get
                {
                    return m_list;
                }
            }

            /// <summary>
            /// Returns the target list to connect with listed objects
            /// </summary>
            public IListWithProperties GetTargetList()
            {
                return m_fieldInfo.GetValue(m_target) as IListWithProperties;
            }

            /// <summary>
            /// Returns the target object
            /// </summary>
            public object Target
            {
                get
                {
                    return m_target;
                }
            }

            /// <summary>
            /// Reference to target list in target object
            /// </summary>
            private FieldInfo m_fieldInfo;

            /// <summary>
            /// Target reference holder
            /// </summary>
            private object m_target;

            /// <summary>
            /// Source list
            /// </summary>
            private IListWithProperties m_list;
        }

        /// <summary>
        /// Container for lists waiting for connection of referenced objects
        /// </summary>
        private class ReferencingNamedList
        {
            /// <summary>
            /// Constructor for referencing lists
            /// </summary>
            /// <param name="fieldInfo"> field reference to target list in target object </param>
            /// <param name="target"> target reference holder </param>
            /// <param name="list"> source list </param>
            public ReferencingNamedList(FieldInfo fieldInfo, object target, INamedList list)
            {
                m_fieldInfo = fieldInfo;
                m_target = target;
                m_list = list;
            }

            /// <summary>
            /// Returns the list of source objects referenced by the target list
            /// </summary>
            public INamedList List
            {
                get
                {
                    return m_list;
                }
            }

            /// <summary>
            /// Returns the target list 
            /// </summary>
            public INamedList GetTargetList()
            {
                return m_fieldInfo.GetValue(m_target) as INamedList;
            }

            /// <summary>
            /// Returns the target object
            /// </summary>
            public object Target
            {
                get
                {
                    return m_target;
                }
            }

            /// <summary>
            /// Reference to target list in target object
            /// </summary>
            private FieldInfo m_fieldInfo;

            /// <summary>
            /// Target reference holder
            /// </summary>
            private object m_target;

            /// <summary>
            /// Source list
            /// </summary>
            private INamedList m_list;
        }

        /// <summary>
        /// Container for lists waiting for connection of referenced objects
        /// </summary>
        private class ReferencingObjectHolder
        {
            /// <summary>
            /// Constructor for referencing lists
            /// </summary>
            /// <param name="fieldInfo"> field reference to target list in target object </param>
            /// <param name="target"> target reference holder </param>
            /// <param name="objectHolder"> source list </param>
            public ReferencingObjectHolder(FieldInfo fieldInfo, object target, IObjectHolder objectHolder)
            {
                m_fieldInfo = fieldInfo;
                m_target = target;
                m_objectHolder = objectHolder;
            }

            /// <summary>
            /// Returns the source object holder
            /// </summary>
            public IObjectHolder ObjectHolder
            {
                get
                {
                    return m_objectHolder;
                }
            }

            /// <summary>
            /// Returns the target list 
            /// </summary>
            /// <returns></returns>
            public IObjectHolder GetTargetHolder()
            {
                return m_fieldInfo.GetValue(m_target) as IObjectHolder;
            }

            /// <summary>
            /// Returns the target object
            /// </summary>
            public object Target
            {
                get
                {
                    return m_target;
                }
            }

            /// <summary>
            /// Reference to target list in target object
            /// </summary>
            private FieldInfo m_fieldInfo;

            /// <summary>
            /// Target reference holder
            /// </summary>
            private object m_target;

            /// <summary>
            /// Source list
            /// </summary>
            private IObjectHolder m_objectHolder;
        }

        /// <summary>
        /// Container for lists waiting for connection of referenced objects
        /// </summary>
        private class ReferencingNamedObjectHolder
        {
            /// <summary>
            /// Constructor for referencing lists
            /// </summary>
            /// <param name="fieldInfo"> field reference to target list in target object </param>
            /// <param name="target"> target reference holder </param>
            /// <param name="namedObjectHolder"> source list </param>
            public ReferencingNamedObjectHolder(FieldInfo fieldInfo, object target, INamedObjectHolder namedObjectHolder)
            {
                m_fieldInfo = fieldInfo;
                m_target = target;
                m_objectHolder = namedObjectHolder;
            }

            /// <summary>
            /// Returns the source list
            /// </summary>
            public INamedObjectHolder ObjectHolder
            {
                get
                {
                    return m_objectHolder;
                }
            }

            /// <summary>
            /// Returns the target list 
            /// </summary>
            /// <returns></returns>
            public INamedObjectHolder GetTargetHolder()
            {
                return m_fieldInfo.GetValue(m_target) as INamedObjectHolder;
            }

            /// <summary>
            /// Returns the target object
            /// </summary>
            public object Target
            {
                get
                {
                    return m_target;
                }
            }

            /// <summary>
            /// Reference to target list in target object
            /// </summary>
            private FieldInfo m_fieldInfo;

            /// <summary>
            /// Target reference holder
            /// </summary>
            private object m_target;

            /// <summary>
            /// Source list
            /// </summary>
            private INamedObjectHolder m_objectHolder;
        }

        /// <summary>
        /// Map of source objects to their copies
        /// </summary>
        private IDictionary<object, object> m_copies;

        /// <summary>
        /// Lists waiting for connection of referenced objects
        /// </summary>
        private System.Collections.ArrayList m_referencingLists;

        /// <summary>
        /// Lists with properties waiting for connection of referenced objects
        /// </summary>
        private System.Collections.ArrayList m_referencingWithPropertiesLists;

        /// <summary>
        /// Named lists waiting for connection of referenced objects
        /// </summary>
        private System.Collections.ArrayList m_referencingNamedList;

        /// <summary>
        /// Object holders waiting for connection of referenced objects
        /// </summary>
        private System.Collections.ArrayList m_referencingObjectHolders;

        /// <summary>
        /// Named object holders waiting for connection of referenced objects
        /// </summary>
        private System.Collections.ArrayList m_referencingNamedObjectHolders;

        /// <summary>
        /// Optional mapping of source context objects to target context objects
        /// </summary>
        private ContextMapping m_contextMapping;

        /// <summary>
        /// HashSet of relations added to the context
        /// </summary>
        private HashSet<string> m_relationSet = new HashSet<string>();

        /// <summary>
        /// Constructor of the connector
        /// </summary>
        public CopyConnector()
        {
            m_copies = new Dictionary<object, object>();
            m_referencingLists = new System.Collections.ArrayList();
            m_referencingWithPropertiesLists = new System.Collections.ArrayList();
            m_referencingObjectHolders = new System.Collections.ArrayList();
            m_referencingNamedObjectHolders = new System.Collections.ArrayList();
            m_referencingNamedList = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Walks every non-public instance field up the type chain of a mapped source object. It
        /// mirrors plain object-holder references and plain list entries onto the mapped target,
        /// but only for objects that were copied in this pass.
        /// </summary>
        private void ConnectContextTargetToCopy(object sourceObject, object targetObject)
        {
            for (Type type = sourceObject.GetType(); type != null; type = type.BaseType)
            {
                FieldInfo[] fieldInfo = type.GetFields(BindingFlags.NonPublic | BindingFlags.Instance);

                foreach (FieldInfo fi in fieldInfo)
                {
                    // Fields marked DoNotCopy are never reconnected.
                    if (fi.GetCustomAttributes(typeof(DoNotCopyAttribute), true).Length != 0)
                    {
                        continue;
                    }
                    object childObject = fi.GetValue(sourceObject);
                    object copyChild = fi.GetValue(targetObject);

                    IObjectHolderWithProperties objId = childObject as IObjectHolderWithProperties;
                    INamedObjectHolder objNId = childObject as INamedObjectHolder;
                    IObjectHolder objIdentifiable = childObject as IObjectHolder;
                    IListWithProperties listWithPropt = childObject as IListWithProperties;
                    INamedList listWithName = childObject as INamedList;

                    // Holders with properties, named holders, named lists and lists with
                    // properties are all skipped here. The order matters: a holder with properties
                    // is tested before the plain holder check it would also match.
                    if (objId != null)
                    {
                        continue;
                    }
                    if (objIdentifiable != null)
                    {
                        object referenceCopy;
                        // The cast assumes the target's field holds an IObjectHolder whenever the
                        // source's field does.
                        if (objIdentifiable.ObjectReference != null &&
                        m_copies.TryGetValue(objIdentifiable.ObjectReference, out referenceCopy))
                        {
                            ((IObjectHolder) copyChild).ObjectReference = referenceCopy;
                        }
                        continue;
                    }
                    if (objNId != null)
                    {
                        continue;
                    }
                    if (listWithName != null)
                    {
                        continue;
                    }
                    if (listWithPropt != null)
                    {
                        continue;
                    }
                    IList copyChildList = childObject as IList;
                    Bentley.RalmeNo.Objects.Engine.BaseObjectList baseObjectList = copyChildList as Bentley.RalmeNo.Objects.Engine.BaseObjectList;
                    // Lists that are only accessed as enumerables are not modified through IList.
                    if (baseObjectList != null && (baseObjectList.IsOnlyAccessedAsEnumerable))
                    {
                        continue;
                    }
                    if (copyChildList != null)
                    {
                        IList copyingChildList = copyChild as IList;

                        IList iterateList = copyChildList;
                        // When source and target share the same list instance, a snapshot is
                        // iterated. This avoids changing the list while enumerating it.
                        if (copyingChildList == copyChildList)
                        {
                            iterateList = new ArrayList(copyChildList);
                        }
                        foreach (object child in iterateList)
                        {
                            object copy;

                            // Adds only copies that are not already present, so repeated
                            // connection does not duplicate entries.
                            if (child != null && m_copies.TryGetValue(child, out copy) && !copyingChildList.Contains(copy))
                            {
                                copyingChildList.Add(copy);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Constructor using context mapping
        /// </summary>
        public CopyConnector(ContextMapping contextMapping) : this()
        {
            m_contextMapping = contextMapping;
        }

        /// <summary>
        /// Throws if the same source is registered twice, because Dictionary.Add rejects duplicate
        /// keys.
        /// </summary>
        internal void Add(object sourceObject, object copiedObject)
        {
            m_copies.Add(sourceObject, copiedObject);
        }

        /// <summary>
        /// Returns the copy of the source target
        /// </summary>
        public object GetCopy(object obj)
        {
            object copy = null;
            // Copies made in this pass take precedence. The context mapping is consulted only when
            // no copy exists. The result is null if neither has the object.
            if (!m_copies.TryGetValue(obj, out copy) && m_contextMapping != null)
            {
                copy = m_contextMapping.GetEquivalent(obj);
            }
            return copy;
        }

        /// <summary>
        /// Returns the original source of copies
        /// </summary>
        public IEnumerable<object> Sources
        {
            get
            {
                return m_copies.Keys;
            }
        }

        /// <summary>
        /// Returns the enumerable list of sources and its copies
        /// </summary>
        public IEnumerable<KeyValuePair<object, object>> SourceCopyPairs
        {
            get
            {
                return m_copies;
            }
        }

        /// <summary>
        /// The registration methods below only queue work. Nothing is connected until
        /// ConnectReferencing runs, after all copies have been added.
        /// </summary>
        internal void AddReferencingList(FieldInfo fieldInfo, object target, IList list)
        {
            m_referencingLists.Add(new ReferencingList(fieldInfo, target, list));
        }

        internal void AddReferencingWithPropertiesList(FieldInfo fieldInfo, object target, IListWithProperties list)
        {
            m_referencingWithPropertiesLists.Add(new ReferencingWithPropertiesList(fieldInfo, target, list));
        }

        internal void AddReferencingNamedList(FieldInfo fieldInfo, object target, INamedList list)
        {
            m_referencingNamedList.Add(new ReferencingNamedList(fieldInfo, target, list));
        }

        internal void AddReferencingObjectHolder(FieldInfo fieldInfo, object target, IObjectHolder objectHolder)
        {
            m_referencingObjectHolders.Add(new ReferencingObjectHolder(fieldInfo, target, objectHolder));
        }

        internal void AddReferencingNamedObjectHolder(FieldInfo fieldInfo, object target, INamedObjectHolder objectHolder)
        {
            m_referencingNamedObjectHolders.Add(new ReferencingNamedObjectHolder(fieldInfo, target, objectHolder));
        }

        /// <summary>
        /// Resolves every queued reference against the copies, falling back to the context mapping.
        /// Order matters here: lists, then lists with properties, then unnamed holders, then named
        /// holders, then named lists, and finally the context-mapping pairs.
        /// </summary>
        internal void ConnectReferencing()
        {
            foreach (ReferencingList referencingList in m_referencingLists)
            {
                IList list = referencingList.GetTargetList();
                BaseObjectList baseObjectList = list as BaseObjectList;

                // A list whose relation has source properties is also queued as a list with
                // properties, so it is skipped here to avoid adding entries twice.
                if (baseObjectList != null && baseObjectList.Relation.HasSourceProperties)
                {
                    // Skip it. Referencing With Properties Will Take Care Of It.
                    continue;
                }

                foreach (object child in referencingList.List)
                {
                    // Null entries in the source list are ignored.
                    if (child == null)
                    {
                        continue;
                    }

                    // GetCopy already falls back to the context mapping, so the mapping branch
                    // below is reached only when both lookups return null.
                    object copy = GetCopy(child);
                    if ((copy != null) && list.Contains(copy))
                    {
                        // We have a copy and it is already in the list
                        continue;
                    }

                    if (copy != null)
                    {
                        list.Add(copy);
                        continue;
                    }

                    // The child hasn't been copied. If we have a mapping, we try to get the equivalent.
                    if (m_contextMapping != null)
                    {
                        copy = m_contextMapping.GetEquivalent(child);
                        
                        if ((copy != null) && !list.Contains(copy))
                        {
                            list.Add(copy);
                        }
                    }
                }
            }

            foreach (ReferencingWithPropertiesList referencingList in m_referencingWithPropertiesLists)
            {
                IListWithProperties list = referencingList.GetTargetList();

                foreach (object child in referencingList.List)
                {
                    if (child == null)
                    {
                        continue;
                    }

                    object copy = GetCopy(child);
                    if (copy != null && list.Contains(copy))
                    {
                        // We have a copy and it is already in the list
                        continue;
                    }

                    // Each added copy must carry the relationship properties of its source entry.
                    // A missing entry throws through ThrowingPolicy, after the copy has already
                    // been added.
                    if (copy != null)
                    {
                        list.Add(copy);
                        ModelRelationshipInfo info = referencingList.List.GetModelRelationshipFromObject(child);
                        if (info == null)
                        {
                            throw ThrowingPolicy.Apply(new Exception("No property information associated to the object."));
                        }
                        list.SetProperties(copy, info);
                        continue;
                    }

                    // The child hasn't been copied. If we have a mapping, we try to get the equivalent.
                    if (m_contextMapping != null)
                    {
                        copy = m_contextMapping.GetEquivalent(child);

                        if (copy != null && !list.Contains(copy))
                        {
                            list.Add(copy);
                            ModelRelationshipInfo info = referencingList.List.GetModelRelationshipFromObject(child);
                            if (info == null)
                            {
                                throw ThrowingPolicy.Apply(new Exception("No property information associated to the object."));
                            }
                            list.SetProperties(copy, info);
                        }
                    }
                }
            }

            // This first pass handles only holders without a name. Named holders are handled in
            // the next loop.
            foreach (ReferencingObjectHolder referencingObjectHolder in m_referencingObjectHolders)
            {
                if (!string.IsNullOrEmpty(referencingObjectHolder.ObjectHolder.Name))
                    continue;

                IObjectHolder objectHolder = referencingObjectHolder.GetTargetHolder();
                
                if (referencingObjectHolder.ObjectHolder.ObjectReference != null)
                {
                    object copy = GetCopy(referencingObjectHolder.ObjectHolder.ObjectReference);
                    // The target holder is replaced only when it does not already reference the
                    // resolved copy.
                    if ((copy != null) && (objectHolder.ObjectReference == copy))
                    {
                        // We have a copy and it is already referenced in the holder
                        continue;
                    }

                    if (copy != null)
                    {
                        objectHolder.ObjectReference = copy;
                        continue;
                    }

                    // The child hasn't been copied. If we have a mapping, we try to get the equivalent.
                    if (m_contextMapping != null)
                    {
                        copy = m_contextMapping.GetEquivalent(referencingObjectHolder.ObjectHolder.ObjectReference);

                        if ((copy != null) && (objectHolder.ObjectReference != copy))
                        {
                            objectHolder.ObjectReference = copy;
                        }
                    }
                }
            }

            // Second pass over the same holders, for named holders only. The holder's reference is
            // not reassigned here; the holder's target is registered under a unique name in a
            // named list of the resolved object.
            foreach (ReferencingObjectHolder referencingObjectHolder in m_referencingObjectHolders)
            {
                string existingName = referencingObjectHolder.ObjectHolder.Name;
                if (string.IsNullOrEmpty(existingName))
                    continue;

                IObjectHolder objectHolder = referencingObjectHolder.GetTargetHolder();

                if (referencingObjectHolder.ObjectHolder.ObjectReference != null)
                {
                    bool differentCopy = false;
                    object copy = GetCopy(referencingObjectHolder.ObjectHolder.ObjectReference);
                    if (copy != null)
                    {
                        // We have a copy of the referenced object
                        
                        differentCopy = true;
                    }
                    else if (m_contextMapping != null)
                    {
                        copy = m_contextMapping.GetEquivalent(referencingObjectHolder.ObjectHolder.ObjectReference);
                        
                        if ((copy != null) && (objectHolder.ObjectReference != copy))
                        {
                            differentCopy = true;
                        }
                    }

                    // copy may come from either GetCopy or the context mapping, depending on which
                    // branch set the flag.
                    if (differentCopy && existingName != null)
                    {
                        GetUniqueName(copy, existingName, referencingObjectHolder.Target); 
                    }
                }
            }

            // Named lists add every resolved entry under its source name, without checking whether
            // the entry is already present.
            foreach (ReferencingNamedList referencingList in m_referencingNamedList)
            {
                INamedList list = referencingList.GetTargetList();

                foreach (object child in referencingList.List)
                {
                    if (child == null)
                    {
                        continue;
                    }

                    object copy = GetCopy(child);
                    if (copy != null)
                    {
                        list.Add(copy, referencingList.List.GetNameFromObject(child));
                        list.GetNameFromObject(copy);
                        continue;
                    }
                    // The child hasn't been copied. If we have a mapping, we try to get the equivalent.
                    if (m_contextMapping != null)
                    {
                        copy = m_contextMapping.GetEquivalent(child);

                        if (copy != null)
                        {
                            list.Add(copy, referencingList.List.GetNameFromObject(child));
                        }
                    }
                }

            }


            // Runs last, so mapped targets are reconnected only after every copy has been
            // registered and the queued lists and holders have been filled.
            if (m_contextMapping != null)
            {
                foreach (var keyPair in m_contextMapping.GetPairs())
                {
                    ConnectContextTargetToCopy(keyPair.Key, keyPair.Value);
                }
            }
        }

        /// <summary>
        /// Loop through all the named list until it is not already used in the namedObject namespace
        /// </summary>
        private string GetUniqueName(object obj, string existingName, object namedObject)
        {
            for (Type type = obj.GetType(); type != null; type = type.BaseType)
            {
                FieldInfo[] fieldInfo = type.GetFields(BindingFlags.NonPublic | BindingFlags.Instance);

                foreach (FieldInfo fi in fieldInfo)
                {
                    if (fi.GetCustomAttributes(typeof(DoNotCopyAttribute), true).Length != 0)
                    {
                        continue;
                    }

                    if (fi.GetValue(obj) is INamedList childList)
                    {
                        string uniqueName = childList.GetUniqueName(existingName);
                        childList.Add(namedObject, uniqueName);
                        return uniqueName;
                    }
                }
            }

            return existingName;
        }

        /// <summary>
        /// Adds a single relation to the list of reverse default copy relations
        /// </summary>
        /// <param name="relationName">full relation name to be added as a reverse default copy relation</param>
        public void AddRelationAsReverseDefaultDeepCopyProcessing(string relationName)
        {
            m_relationSet.Add(relationName);
        }

        /// <summary>
        /// Determines if the relation is either configured with the ReverseDefaultDeepCopyProcessing attribute
        /// or is in the AddRelationAsReverseDefaultDeepCopyProcessing list
        /// </summary>
        /// <param name="relation">full relation name to be added as a reverse default copy relation</param>
        internal bool IsReverseDefaultDeepCopyProcessing(IManagedRelationship relation)
        {
            return relation.ReverseDefaultDeepCopyProcessing || m_relationSet.Contains(relation.RelationName);
        }
    }
}
