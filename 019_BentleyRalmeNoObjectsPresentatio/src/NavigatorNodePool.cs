/*
 * Keeps a process-wide pool of NavObject nodes, indexed by object-key string and by object space,
 * and tracks which object spaces each tree provider uses. Lookups and GetTreeContextId go through
 * GetAssociatedObjectSpace. There, a space related to one already registered for the provider is
 * replaced by the registered one. Otherwise the space gets a key such as "M0" or "I1", and its
 * change events are forwarded to TreeManager. Add stores nodes and the GetNavObject/GetNavObjects
 * overloads find them, while Remove and RemoveAll drop them and dispose object spaces whose key
 * lists become empty. A space marked with StartOSTransaction is not disposed until
 * EndOSTransaction.
 */
using System;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects.Presentation
{
    class NavigatorNodePool
    {
        private Logger m_logger;
        /// <summary>
        /// Created on first access and named after the runtime type.
        /// </summary>
        internal Logger Logger
        {
            get
            {
                if (m_logger == null)
                {
                    m_logger = new Logger(GetType().ToString());
                }

                return m_logger;
            }
        }

        /// <summary>
        /// Single shared pool; the constructor is private, so Instance is the only way to obtain
        /// it.
        /// </summary>
        private static NavigatorNodePool s_instance;

        //string treeProviderName | key IObjectSpace | IObjectSpace
        IDictionary<string, IDictionary<string, IObjectSpace>> m_objectSpaces;

        //ObjectSpace | string treeProviderName list
        IDictionary<IObjectSpace, IList<string>> m_relatedTrees;

        //ObjectSpace | list of keys of all NavigatorNodes that belongs to this Pool
        IDictionary<IObjectSpace, IList<string>> m_keys; 

        //ObjectKeyString | NavObjects keyed by UniqueTypeName + ObjectSpace
        IDictionary<string, IDictionary<string, NavObject>> m_navObjects; 
        
        /// <summary>
        /// Object spaces between StartOSTransaction and EndOSTransaction; cleanup must not dispose
        /// these while they are listed.
        /// </summary>
        IList<IObjectSpace> m_inTransactionObjectSpaces;
        /// <summary>
        /// Object spaces whose last key went away during a transaction; EndOSTransaction runs their
        /// cleanup.
        /// </summary>
        IList<IObjectSpace> m_delayDisposeObjectSpaces;

        private NavigatorNodePool()
        {
            m_objectSpaces = new Dictionary<string, IDictionary<string, IObjectSpace>>();
            m_relatedTrees = new Dictionary<IObjectSpace, IList<string>>();
            m_keys = new Dictionary<IObjectSpace, IList<string>>();
            m_navObjects = new Dictionary<string, IDictionary<string, NavObject>>();

            m_inTransactionObjectSpaces = new List<IObjectSpace>();
            m_delayDisposeObjectSpaces = new List<IObjectSpace>();
        }

        ~NavigatorNodePool()
        {

        }

        /// <summary>
        /// The pool is created the first time this property is read and reused afterwards.
        /// </summary>
        public static NavigatorNodePool Instance
        {
            get
            {
                if (s_instance == null)
                {
                    s_instance = new NavigatorNodePool();
                }

                return s_instance;
            }
        }

        //public for 2nd presentation
        public string GetTreeContextId(string treeProviderName, IObjectSpace objectSpace)
        {
            // Resolving the associated space registers it for this provider if needed, so the key
            // always refers to an entry in m_objectSpaces.
            string key;
            GetAssociatedObjectSpace(treeProviderName, objectSpace, out key);
            // The provider name and the space key are joined by the character with code 8, which
            // GetObjectSpace splits on. For example, provider "T" with key "M0" yields "T", that
            // character, then "M0".
            return treeProviderName + (char)8 + key;
        }

        //public for 2nd presentation
        public IObjectSpace GetObjectSpace(string treeContextId, out string treeProviderName)
        {
            // args[0] is the provider name and args[1] is the object-space key written by
            // GetTreeContextId.
            string[] args = treeContextId.Split((char)8);

            treeProviderName = args[0];
            // Returns null when the provider or the key is no longer registered, for example after
            // cleanup removed the space.
            if (m_objectSpaces.ContainsKey(treeProviderName) && m_objectSpaces[treeProviderName].ContainsKey(args[1]))
            {
                return m_objectSpaces[treeProviderName][args[1]];
            }

            return null;
        }

        //public for 2nd presentation
        public void Add(string treeProviderName, IObjectSpace objectSpace, ObjectKey oKey, NavObject navObject)
        {
            Add(treeProviderName, objectSpace, ObjectHandlerManager.Instance.GetObjectKeyAsString(oKey), navObject);
        }

        /// <summary>
        /// Stores the node without resolving the associated object space, so callers must pass the
        /// space already returned by a lookup. Otherwise the node is filed under a space the
        /// lookups never compare against.
        /// </summary>
        public void Add(string treeProviderName, IObjectSpace objectSpace, string ecKey, NavObject navObject)
        {
            this.Logger.Log("Add - treeProviderName:{0}, OSid:{1}, key:{2}, uniqueId:{3}", treeProviderName, objectSpace.ToString(), ecKey, navObject.UniqueTypeName);
 
            IDictionary<string, NavObject> navObjs;
            IList<string> keys;
            // m_keys records every key string used in this space; cleanup later checks whether
            // this list is empty.
            if (!this.m_keys.TryGetValue(objectSpace, out keys))
            {
                keys = new List<string>();
                m_keys.Add(objectSpace, keys);
            }

            // The key is listed once per space even when several nodes share it.
            if (!keys.Contains(ecKey))
            {
                keys.Add(ecKey);
            }

            if (!this.m_navObjects.TryGetValue(ecKey, out navObjs))
            { 
                navObjs = new Dictionary<string, NavObject>(); 
                m_navObjects.Add(ecKey, navObjs); 
            }

            // Within one key's bucket, entries are told apart by type name plus the space's
            // ToString(), so only one node per type and space can exist for a key.
            string navTypeKey = navObject.UniqueTypeName + objectSpace.ToString(); 
            if (!navObjs.ContainsKey(navTypeKey))
            {
                navObjs.Add(navTypeKey, navObject); 
                navObject.InPool = true; 
            } 
            else
            {
                // A second node with the same type, space and key is rejected rather than
                // replacing the stored one.
                throw new System.Exception("Duplicated NavObject Added."); 
            }
        }

        /// <summary>
        /// Finds the node of type uniqueId for a key in the provider's associated space.
        /// </summary>
        public NavObject GetNavObject(string treeProviderName, IObjectSpace objectSpace, ObjectKey ecKey, string uniqueId)
        {
            this.Logger.Log("Get - treeProviderName:{0}, OSid:{1}, key:{2}, uniqueId:{3}", treeProviderName, objectSpace.ToString(), ecKey, uniqueId);

            // The passed space may be disposed here and replaced by the registered related space;
            // the comparison below uses the replacement.
            objectSpace = GetAssociatedObjectSpace(treeProviderName, objectSpace); 

            IDictionary<string, NavObject> navObjs = null;

            // A null key, or a key with no bucket, falls back first to a bucket filed under
            // uniqueId and then to the bucket filed under the empty-string key.
            if (ecKey == null || !m_navObjects.TryGetValue(ObjectHandlerManager.Instance.GetObjectKeyAsString(ecKey), out navObjs)) 
            {
                // Try Get Root for lazy run-time insertion of Root.
                if (!m_navObjects.TryGetValue(uniqueId, out navObjs))
                {
                    m_navObjects.TryGetValue("", out navObjs);
                }
            }

            if (navObjs != null)
            {
                foreach (NavObject navObject in navObjs.Values)
                {
                    // Object spaces are compared by reference, as == on an interface type does.
                    if (navObject.ObjectSpace == objectSpace && navObject.UniqueTypeName == uniqueId)
                    { 
                        return navObject;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Returns all nodes for a key in the provider's associated space, as a new list; the
        /// result is empty rather than null when nothing matches.
        /// </summary>
        public IEnumerable<NavObject> GetNavObjects(string treeProviderName, IObjectSpace objectSpace, ObjectKey ecKey)
        {
            this.Logger.Log("Get - treeProviderName:{0}, OSid:{1}, key:{2}", treeProviderName, objectSpace.ToString(), ecKey);

            objectSpace = GetAssociatedObjectSpace(treeProviderName, objectSpace);

            IDictionary<string, NavObject> navObjs = null;

            // Unlike the single-node lookup, there is no uniqueId fallback here; a missing key
            // goes straight to the empty-string bucket.
            if (ecKey == null || !m_navObjects.TryGetValue(ObjectHandlerManager.Instance.GetObjectKeyAsString(ecKey), out navObjs))
            {
                m_navObjects.TryGetValue("", out navObjs);
            }

            IList<NavObject> navObjList = new List<NavObject>();
            if (navObjs != null)
            {
                foreach (NavObject navObject in navObjs.Values)
                {
                    if (navObject.ObjectSpace == objectSpace)
                    {
                        navObjList.Add(navObject);
                    }
                }
            }

            return navObjList;
        }


        private ObjectKey GetObjectKeyFromObject(IObjectSpace objectSpace, object obj)
        {
            return ObjectHandlerManager.Instance.GetObjectKeyFromObject(objectSpace, obj);
        }

        //public for 2nd presentation
        public NavObject GetNavObject(string treeProviderName, ref IObjectSpace objectSpace, object obj, string uniqueId)
        {
            this.Logger.Log("Get - treeProviderName:{0}, OSid:{1}, obj:{2}, uniqueId:{3}", treeProviderName, objectSpace.ToString(), obj, uniqueId);

            objectSpace = GetAssociatedObjectSpace(treeProviderName, objectSpace);

            // A null obj is looked up under the empty-string key, the same bucket the other
            // lookups fall back to.
            string ecKeyStr = "";
            if (obj != null)
            {
                ObjectKey ecKey = GetObjectKeyFromObject(objectSpace, obj);
                ecKeyStr = ObjectHandlerManager.Instance.GetObjectKeyAsString(ecKey);
            }

            IDictionary<string, NavObject> navObjs;
            if (m_navObjects.TryGetValue(ecKeyStr, out navObjs))
            {
                foreach (NavObject navObject in navObjs.Values)
                {
                    if (navObject.ObjectSpace == objectSpace && navObject.UniqueTypeName == uniqueId)
                    {
                        return navObject;
                    }
                }
            }

            return null;
        }

        //public for 2nd presentation
        public NavObject GetNavObject(string treeProviderName, ref IObjectSpace objectSpace, ObjectKey oKey)
        {
            string ecKey = ObjectHandlerManager.Instance.GetObjectKeyAsString(oKey);

            this.Logger.Log("Get - treeProviderName:{0}, key:{1}", treeProviderName, ecKey);

            objectSpace = GetAssociatedObjectSpace(treeProviderName, objectSpace);

            IDictionary<string, NavObject> navObjs;
            if (m_navObjects.TryGetValue(ecKey, out navObjs))
            {
                foreach (NavObject navObject in navObjs.Values)
                {
                    if (navObject.ObjectSpace == objectSpace)
                    {
                        return navObject;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Removes this exact node from every bucket that holds it, then trims key lists. Object
        /// spaces that end up with no keys are appended to osToRemoveList, or to the delay list
        /// while in a transaction, for the caller to clean up.
        /// </summary>
        private void Remove(NavObject navObject, IList<IObjectSpace> osToRemoveList)
        {
            this.Logger.Log("Rem - treeProviderName:{0}, OSid:{1}, key:{2}, uniqueId:{3}", navObject.TreeProviderName, navObject.ObjectSpace.ToString(), "??", navObject.UniqueTypeName);

            string nKey = navObject.UniqueTypeName + navObject.ObjectSpace.ToString();

            IList<string> keyToRemoveList = new List<string>();

            //Remove key
            foreach (KeyValuePair<string, IDictionary<string, NavObject>> kvp in m_navObjects)
            {
                IDictionary<string, NavObject> navObjs = kvp.Value;
                // The reference check keeps a different node stored under the same type-and-space
                // key from being removed.
                if (navObjs.ContainsKey(nKey) && navObjs[nKey] == navObject)
                {
                    navObjs.Remove(nKey);
                    if (navObjs.Count == 0)
                    {
                        keyToRemoveList.Add(kvp.Key);
                    }
                }
            }

            // Buckets are deleted after the loop because m_navObjects cannot be modified while it
            // is being enumerated.
            foreach (string remKey in keyToRemoveList)
            {
                m_navObjects.Remove(remKey);
            }

            //Remove object space and objects
            foreach (KeyValuePair<IObjectSpace, IList<string>> kvp in m_keys)
            {
                IList<string> keys = kvp.Value;

                // A key leaves a space's list only when its whole bucket emptied; if other nodes
                // still use the key, the space stays alive.
                foreach (string remKey in keyToRemoveList)
                {
                    if (keys.Contains(remKey))
                    {
                        keys.Remove(remKey);

                        if (keys.Count == 0)
                        {
                            // A space in a transaction is deferred to EndOSTransaction instead of
                            // being disposed now.
                            if (m_inTransactionObjectSpaces.Contains(kvp.Key))
                            {
                                m_delayDisposeObjectSpaces.Add(kvp.Key);
                            }
                            else
                            {
                                osToRemoveList.Add(kvp.Key);
                            }
                        }
                    }
                }
            }
        }

        //public for 2nd presentation
        public void Remove(NavObject navObject)
        {
            // Collects spaces emptied by this removal and disposes them in one pass afterwards.
            IList<IObjectSpace> osToRemoveList = new List<IObjectSpace>();
            Remove(navObject, osToRemoveList);
            CleanupOStoRemoveList(osToRemoveList);
        }

        //public for 2nd presentation
        public void RemoveAll(string treeProviderName, IObjectSpace ownedOS)
        {
            this.Logger.Log("RemoveAll - treeProviderName:{0}", treeProviderName);

            IList<IObjectSpace> osToRemoveList = new List<IObjectSpace>();

            IList<NavObject> navObjToRemoveList = new List<NavObject>();

            IDictionary<string, IObjectSpace> objectSpaces;
            
            List<string> keys = new List<string>();
            // The empty-string bucket is always scanned, since lookups file nodes there when they
            // have no key.
            keys.Add("");
            
            if (m_objectSpaces.TryGetValue(treeProviderName, out objectSpaces))
            {
                foreach (IObjectSpace os in objectSpaces.Values)
                {
                    IList<string> keyList;
                    if (m_keys.TryGetValue(os, out keyList))
                    {
                        keys.AddRange(keyList);
                    }
                }

                foreach (string key in keys)
                {
                    IDictionary<string, NavObject> navObjs;
                    if (m_navObjects.TryGetValue(key, out navObjs))
                    {
                        foreach (NavObject navObject in navObjs.Values)
                        {
                            // Only nodes whose space is one of this provider's spaces are taken;
                            // other providers' nodes in the same buckets stay.
                            if (objectSpaces.Values.Contains(navObject.ObjectSpace))
                            {
                                navObjToRemoveList.Add(navObject);
                            }
                        }
                    }
                }
                // The provider's space table is emptied before the nodes are removed, so later
                // lookups for this provider register fresh spaces.
                objectSpaces.Clear();
            }
            
            // Nodes are processed from last collected to first. Each is unhooked from its parent
            // only when both Parent and Root are set, then removed from the pool and disposed.
            for (int i = navObjToRemoveList.Count; i > 0; i--)
            {
                NavObject navObj = navObjToRemoveList[i - 1];
                if (navObj.Parent != null && navObj.Root != null)
                {
                    navObj.Parent.UnhookChild(navObj);
                }

                Remove(navObj, osToRemoveList); 
                navObj.Dispose();
            }

            // ownedOS is excluded from cleanup, so it is neither deregistered nor disposed here,
            // even if it ran out of keys.
            osToRemoveList.Remove(ownedOS);

            CleanupOStoRemoveList(osToRemoveList);
        }

        /// <summary>
        /// Finalizes removal of object spaces. Only spaces whose key list is still empty are
        /// dropped, since keys may have been added again after the space was listed, for instance
        /// during a transaction.
        /// </summary>
        private void CleanupOStoRemoveList(IList<IObjectSpace> osToRemove)
        {
            if (osToRemove != null && osToRemove.Count > 0)
            {
                IList<IObjectSpace> osToRemoveFinal = new List<IObjectSpace>();

                foreach (IObjectSpace os in osToRemove)
                {
                    // The m_keys indexer expects every listed space to still have an entry, which
                    // holds for spaces collected by Remove from m_keys itself.
                    if (m_keys[os].Count == 0)
                    {
                        m_keys.Remove(os);
                        osToRemoveFinal.Add(os);
                    }
                }

                foreach (IObjectSpace os in osToRemoveFinal)
                {
                    IList<string> contextIds;
                    // Deregistration and disposal happen only for spaces recorded in
                    // m_relatedTrees, which GetAssociatedObjectSpace fills when it registers a
                    // space.
                    if (m_relatedTrees.TryGetValue(os, out contextIds))
                    {
                        foreach (string id in contextIds)
                        {
                            IDictionary<string, IObjectSpace> objectSpaces;
                            if (m_objectSpaces.TryGetValue(id, out objectSpaces))
                            {
                                string key = null;
                                // The space's key under each provider is found by scanning values,
                                // because m_objectSpaces is keyed by key string, not by space.
                                foreach (KeyValuePair<string, IObjectSpace> kvp in objectSpaces)
                                {
                                    if (kvp.Value == os)
                                    {
                                        key = kvp.Key;
                                        break;
                                    }
                                }

                                if (key != null)
                                {
                                    objectSpaces.Remove(key);
                                }
                            }
                        }

                        m_relatedTrees.Remove(os);
                        // Read-only spaces and already-disposed spaces are left undisposed.
                        if (!os.IsDisposed && !os.ReadOnly)
                        {
                            os.Dispose();
                        }
                    }
                }
            }
        }

        //public for 2nd presentation
        public void BeginSequenceOfChanges()
        {
            // Roots from the handler manager are notified first. The loop below skips
            // RootNavObject entries, so roots get the call only through this loop.
            foreach (RootNavObject root in ObjectHandlerManager.Instance.GetAllRootNodes())
            {
                root.BeginSequenceOfChanges();
            }

            foreach (IDictionary<string, NavObject> navObjDict in m_navObjects.Values)
            {
                foreach (NavObject navObj in navObjDict.Values)
                {
                    if (navObj is RootNavObject)
                    {
                        continue;
                    }

                    // Only pooled nodes that implement ISequenceOfChange are notified.
                    ISequenceOfChange soc = navObj as ISequenceOfChange;
                    if (soc != null)
                    {
                        soc.BeginSequenceOfChanges();
                    }
                }
            }
        }

        //public for 2nd presentation
        public void EndSequenceOfChanges()
        {
            // Mirrors BeginSequenceOfChanges, with roots first and RootNavObject entries skipped
            // in the pool loop.
            foreach (RootNavObject root in ObjectHandlerManager.Instance.GetAllRootNodes())
            {
                root.EndSequenceOfChanges();
            }

            foreach (IDictionary<string, NavObject> navObjDict in m_navObjects.Values)
            {
                foreach (NavObject navObj in navObjDict.Values)
                {
                    if (navObj is RootNavObject)
                    {
                        continue;
                    }

                    ISequenceOfChange soc = navObj as ISequenceOfChange;
                    if (soc != null)
                    {
                        soc.EndSequenceOfChanges();
                    }
                }
            }
        }
        public void StartOSTransaction(IObjectSpace os)
        {
            // Repeated starts for the same space are recorded once, so one EndOSTransaction clears
            // it.
            if (!m_inTransactionObjectSpaces.Contains(os))
            {
                m_inTransactionObjectSpaces.Add(os);
            }
        }

        public void EndOSTransaction(IObjectSpace os)
        {
            m_inTransactionObjectSpaces.Remove(os);

            // If the space lost its last key during the transaction, cleanup runs now. It rechecks
            // that the key list is still empty, so keys added in the meantime keep the space
            // alive.
            if (m_delayDisposeObjectSpaces.Contains(os))
            {
                m_delayDisposeObjectSpaces.Remove(os);
                IList<IObjectSpace> osToRemoveList = new List<IObjectSpace>();
                osToRemoveList.Add(os);
                CleanupOStoRemoveList(osToRemoveList);
            }
        }

        public bool IsInTransaction(IObjectSpace os)
        {
            return m_inTransactionObjectSpaces.Contains(os);
        }

        private IObjectSpace GetAssociatedObjectSpace(string treeProviderName, IObjectSpace objectSpace)
        {
            string key;
            return GetAssociatedObjectSpace(treeProviderName, objectSpace, out key);
        }

        /// <summary>
        /// Maps a space to the one registered for the provider. Relatedness is decided by
        /// IsRelatedTo on each registered space, and the first match wins. With no match, the
        /// passed space is registered under a new key. A null space yields a null result and an
        /// empty key.
        /// </summary>
        private IObjectSpace GetAssociatedObjectSpace(string treeProviderName, IObjectSpace objectSpace, out string key)
        {
            if (objectSpace == null)
            {
                key = "";
                return null;
            }

            if (m_objectSpaces.ContainsKey(treeProviderName))
            {
                foreach (KeyValuePair<string, IObjectSpace> kvp in m_objectSpaces[treeProviderName])
                {
                    if (kvp.Value.IsRelatedTo(objectSpace))
                    {
                        // When a related but different instance was passed, that instance is
                        // disposed and the registered one is returned, so callers must continue
                        // with the returned value.
                        if (objectSpace != kvp.Value)
                        {
                            objectSpace.Dispose();
                        }

                        key = kvp.Key;
                        return kvp.Value;
                    }
                }

                // Numbering starts at the current count and moves upward until an unused key is
                // found, because removals can leave gaps that make the count collide with an
                // existing key.
                int index = m_objectSpaces[treeProviderName].Count;
                do
                {
                    if (objectSpace.IsMasterObjectSpace)
                    {
                        // The key is a prefix plus the count of spaces already registered for this
                        // provider, or the next free number if that key is taken. For example, a
                        // non-master space added after two others gets "I2".
                        key = string.Format("M{0}", index);
                    }
                    else
                    {
                        key = string.Format("I{0}", index);
                    }
                    index++;
                }
                while (m_objectSpaces[treeProviderName].ContainsKey(key));
                m_objectSpaces[treeProviderName].Add(key, objectSpace);
                // Each newly registered space reports changes through objectSpace_ObjectChanged,
                // which looks up its providers in m_relatedTrees.
                objectSpace.ObjectChanged += new ObjectChangeEventHandler(objectSpace_ObjectChanged);

                IList<string> treeProviderNames;
                if (!m_relatedTrees.TryGetValue(objectSpace, out treeProviderNames))
                {
                    treeProviderNames = new List<string>();
                    m_relatedTrees.Add(objectSpace, treeProviderNames);
                }

                // A space shared by several providers accumulates each provider name here; cleanup
                // uses this list to deregister it everywhere.
                treeProviderNames.Add(treeProviderName);
            }
            else
            {
                IDictionary<string, IObjectSpace> osDict = new Dictionary<string, IObjectSpace>();

                if (objectSpace.IsMasterObjectSpace)
                {
                    // A provider's first space always gets "M0" or "I0", since the new dictionary
                    // is empty.
                    key = string.Format("M{0}", osDict.Count);
                }
                else
                {
                    key = string.Format("I{0}", osDict.Count);
                }

                osDict.Add(key, objectSpace);
                m_objectSpaces.Add(treeProviderName, osDict);
                objectSpace.ObjectChanged += new ObjectChangeEventHandler(objectSpace_ObjectChanged);

                IList<string> treeProviderNames;
                if (!m_relatedTrees.TryGetValue(objectSpace, out treeProviderNames))
                {
                    treeProviderNames = new List<string>();
                    m_relatedTrees.Add(objectSpace, treeProviderNames);
                }

                treeProviderNames.Add(treeProviderName);
            }

            return objectSpace;
        }

        /// <summary>
        /// Forwards a change to TreeManager together with every provider that registered the
        /// sending space; changes from unregistered senders are ignored.
        /// </summary>
        private void objectSpace_ObjectChanged(object sender, ObjectChangeEventArgs e)
        {
            IList<string> treeProviderNames;
            IObjectSpace os = sender as IObjectSpace;
            if (os != null)
            {
                if (m_relatedTrees.TryGetValue(os, out treeProviderNames))
                    TreeManager.Instance.ObjectChanged(treeProviderNames, e);
            }
        } 
        private void RefreshNodes(IObjectSpace objectSpace, ObjectKey objectKey)
        {
            IDictionary<string, NavObject> navNodes;
            // The bucket is looked up by objectKey.ToString(), and RefreshRaw is called only on
            // nodes belonging to the given space.
            if (m_navObjects.TryGetValue(objectKey.ToString(), out navNodes))
            {
                foreach (NavObject navNode in navNodes.Values)
                {
                    if (navNode.ObjectSpace == objectSpace)
                    {
                        navNode.RefreshRaw();
                    }
                }
            }
        }
    }
}
