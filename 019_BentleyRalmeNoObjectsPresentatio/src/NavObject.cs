using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.EC.Persistence;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// A node of the navigator's presentation tree: the object it shows (ObjectReference) in the object space and tree
    /// provider of its root, its parent, its children (asked of GetChildren, the friend providers and the non-graphic
    /// children), its actions and its EC instance of the NavObject presentation class. Declared by no file of the part:
    /// written here from its callers and the classes deriving from it.
    /// </summary>
    public abstract class NavObject : IActionGenerator, IDisposable
    {
        private static PresentationLightweightClass s_navObjectClass;

        private NavObject m_parent;
        private object m_objectReference;
        private IObjectSpace m_objectSpace;
        private string m_treeProviderName;
        private string m_key;
        private uint m_sortPriority;
        private bool m_childrenFilled;
        private IList<NavObject> m_children;
        private IECInstance m_ecInstance;

        protected NavObject()
        {
        }

        protected NavObject(NavObject parent, IObjectSpace objectSpace, string name, object obj, string treeProviderName)
        {
            Initialize(objectSpace, name, obj, treeProviderName, parent);
        }

        protected NavObject(NavObject parent, object obj)
        {
            m_objectReference = obj;
            if (null != parent)
            {
                m_objectSpace = parent.ObjectSpace;
                m_treeProviderName = parent.TreeProviderName;
                SetParent(parent);
            }
        }

        /// <summary>
        /// The presentation class of the navigator's nodes (made once).
        /// </summary>
        public static LightweightClass GetNavObjectClass()
        {
            if (null == s_navObjectClass)
            {
                s_navObjectClass = new PresentationLightweightClass("NavObject");
            }
            return s_navObjectClass;
        }

        /// <summary>
        /// True when the node has made its EC instance.
        /// </summary>
        public static bool HasECInstance(NavObject navObject)
        {
            return null != navObject && null != navObject.m_ecInstance;
        }

        /// <summary>
        /// Binds the node to its object space, key, object, tree provider and parent.
        /// </summary>
        public virtual void Initialize(IObjectSpace objectSpace, string name, object obj, string treeName, NavObject parent)
        {
            m_objectSpace = objectSpace;
            m_key = name;
            m_objectReference = obj;
            m_treeProviderName = treeName;
            if (null != parent)
            {
                SetParent(parent);
            }
            ResetChildrenFilled();
        }

        public abstract string GetName();

        public virtual void SetName(string newName)
        {
        }

        public virtual bool CanBeRenamed()
        {
            return false;
        }

        /// <summary>
        /// Starts the in-place edit of the node's name in the tree that shows it: the host's navigator, which is not
        /// rebuilt here (no tree of the part edits labels), so nothing starts.
        /// </summary>
        public virtual void EditName()
        {
        }

        /// <summary>
        /// The type of the node as the node pool keys it (the class name by default).
        /// </summary>
        public virtual string UniqueTypeName
        {
            get { return GetType().Name; }
        }

        public virtual string IconName
        {
            get { return null; }
        }

        public virtual bool SortChildren
        {
            get { return true; }
        }

        /// <summary>
        /// Higher values appear closer to the top of the tree.
        /// </summary>
        public virtual uint SortPriority
        {
            get { return m_sortPriority; }
            set { m_sortPriority = value; }
        }

        public virtual bool HasDynamicListOfChildren
        {
            get { return false; }
        }

        public NavObject Parent
        {
            get { return m_parent; }
        }

        public virtual void SetParent(NavObject parent)
        {
            m_parent = parent;
        }

        /// <summary>
        /// The root of the tree the node belongs to (the node itself for a root).
        /// </summary>
        public RootNavObject Root
        {
            get
            {
                NavObject node = this;
                while (null != node.m_parent)
                {
                    node = node.m_parent;
                }
                return node as RootNavObject;
            }
        }

        public bool IsRootNode { get; set; }

        public bool InPool { get; set; }

        public int MovedIndex { get; set; }

        public object ObjectReference
        {
            get { return m_objectReference; }
        }

        /// <summary>
        /// The name (or key) the node was initialized with.
        /// </summary>
        public string Name
        {
            get { return m_key; }
        }

        /// <summary>
        /// The key of the node's object as text (empty without an object or object space).
        /// </summary>
        public string ObjectReferenceInstanceId
        {
            get
            {
                if (null == m_objectReference || null == m_objectSpace)
                {
                    return string.Empty;
                }
                ObjectKey key = ObjectHandlerManager.Instance.GetObjectKeyFromObject(m_objectSpace, m_objectReference);
                return null == key ? string.Empty : ObjectHandlerManager.Instance.GetObjectKeyAsString(key);
            }
        }

        public IObjectSpace ObjectSpace
        {
            get { return m_objectSpace; }
        }

        public void SetObjectSpace(IObjectSpace objectSpace)
        {
            m_objectSpace = objectSpace;
        }

        public string TreeProviderName
        {
            get { return m_treeProviderName; }
        }

        /// <summary>
        /// True when the node's object may show properties.
        /// </summary>
        public virtual bool CanHaveProperty
        {
            get { return true; }
        }

        /// <summary>
        /// The node's instance of the NavObject presentation class (made on first use, over the node).
        /// </summary>
        public IECInstance ECInstance
        {
            get
            {
                if (null == m_ecInstance)
                {
                    m_ecInstance = CreateECInstance();
                }
                return m_ecInstance;
            }
        }

        protected virtual IECInstance CreateECInstance()
        {
            return GetNavObjectClass().CreateInstance(this);
        }

        public virtual bool CanHaveChildren()
        {
            return true;
        }

        /// <summary>
        /// The objects (or nodes) below this node; none by default.
        /// </summary>
        public virtual IEnumerable GetChildren(ChildrenType childrenType)
        {
            yield break;
        }

        /// <summary>
        /// The nodes below this node that show no object of the object space; none by default.
        /// </summary>
        public virtual IList<NavObject> GetNonGraphicChildren(ChildrenType childrenType)
        {
            return null;
        }

        /// <summary>
        /// Every node below this one: its children (objects turned into pooled nodes through their handlers), the
        /// friend providers' nodes and the non-graphic children. Explorer children are kept until ResetChildrenFilled.
        /// </summary>
        public IList<NavObject> GetAllChildren(ChildrenType childrenType)
        {
            if (childrenType == ChildrenType.Explorer && m_childrenFilled && !HasDynamicListOfChildren)
            {
                return new List<NavObject>(m_children);
            }

            List<NavObject> children = new List<NavObject>();
            if (CanHaveChildren())
            {
                uint index = 0;
                foreach (object child in GetChildren(childrenType))
                {
                    NavObject childNode = child as NavObject;
                    if (null == childNode && null != child)
                    {
                        childNode = ObjectHandlerManager.Instance.GetNavObject(TreeProviderName, ObjectSpace, child, this, index);
                    }
                    if (null != childNode)
                    {
                        if (childNode.Parent != this)
                        {
                            childNode.SetParent(this);
                        }
                        children.Add(childNode);
                    }
                    ++index;
                }

                if (null != ObjectReference)
                {
                    FriendsManager.GetInstance().GetNodesForNavigation(ObjectSpace, this, childrenType, children, ObjectReference);
                }

                IList<NavObject> nonGraphicChildren = GetNonGraphicChildren(childrenType);
                if (null != nonGraphicChildren)
                {
                    children.AddRange(nonGraphicChildren);
                }
            }

            if (childrenType == ChildrenType.Explorer)
            {
                m_children = new List<NavObject>(children);
                m_childrenFilled = true;
            }
            return children;
        }

        /// <summary>
        /// True when the explorer children were asked for and are kept.
        /// </summary>
        public bool AreChildrenFilled
        {
            get { return m_childrenFilled; }
        }

        /// <summary>
        /// True when a change of the node's object replaces all its children; false by default.
        /// </summary>
        public virtual bool ReplaceChildrenOnChange
        {
            get { return false; }
        }

        /// <summary>
        /// Adds a child (a node, or an object turned into its pooled node) to the kept explorer children.
        /// </summary>
        public void AddAsChild(object child, bool refresh)
        {
            AddAsChild(child, refresh, false, -1);
        }

        /// <summary>
        /// Adds a child to the kept explorer children; a moved child goes to movedIndex (or stays where it is).
        /// Nothing is kept while the children were not asked for: they will be found then.
        /// </summary>
        public void AddAsChild(object child, bool refresh, bool moved, int movedIndex)
        {
            if (!m_childrenFilled || null == child)
            {
                return;
            }
            NavObject childNode = child as NavObject;
            if (null == childNode)
            {
                childNode = ObjectHandlerManager.Instance.GetNavObject(TreeProviderName, ObjectSpace, child, this, (uint)m_children.Count);
                if (null == childNode)
                {
                    return;
                }
            }
            if (childNode.Parent != this)
            {
                childNode.SetParent(this);
            }
            int index = m_children.IndexOf(childNode);
            if (moved && index >= 0 && movedIndex >= 0 && movedIndex < m_children.Count && index != movedIndex)
            {
                m_children.RemoveAt(index);
                m_children.Insert(movedIndex, childNode);
            }
            else if (index < 0)
            {
                if (moved && movedIndex >= 0 && movedIndex <= m_children.Count)
                {
                    m_children.Insert(movedIndex, childNode);
                }
                else
                {
                    m_children.Add(childNode);
                }
            }
            if (refresh)
            {
                RefreshRaw();
            }
        }

        /// <summary>
        /// Removes a child from the kept children and disposes of it.
        /// </summary>
        public void RemoveChild(NavObject child)
        {
            if (null == child)
            {
                return;
            }
            UnhookChild(child);
            child.Dispose();
        }

        /// <summary>
        /// Removes a child from the kept children and detaches it, leaving it alive (it may be added elsewhere).
        /// </summary>
        public void PartialRemoveChild(NavObject child)
        {
            if (null == child)
            {
                return;
            }
            UnhookChild(child);
            child.m_parent = null;
        }

        /// <summary>
        /// Takes a child out of the kept children.
        /// </summary>
        public void UnhookChild(NavObject child)
        {
            if (null != m_children)
            {
                m_children.Remove(child);
            }
        }

        /// <summary>
        /// Tells the trees showing the node that it changed: the root reloads its navigator tree.
        /// </summary>
        public virtual void RefreshRaw()
        {
            RootNavObject root = Root;
            if (null != root && !root.IsTreeUpdateSupressed())
            {
                root.ScheduleNavigatorTreeReload();
            }
        }

        /// <summary>
        /// The presentation instances of the node's object's properties (none without an object).
        /// </summary>
        public virtual List<IECInstance> GetPropertyList()
        {
            List<IECInstance> list = new List<IECInstance>();
            if (null != m_objectReference && null != m_objectSpace)
            {
                ObjectKey key = ObjectHandlerManager.Instance.GetObjectKeyFromObject(m_objectSpace, m_objectReference);
                if (null != key)
                {
                    ECInstanceList properties = ObjectHandlerManager.Instance.GetProperties(m_objectSpace, key);
                    if (null != properties)
                    {
                        list.AddRange(properties);
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// The item types attached to the node's object; none by default.
        /// </summary>
        public virtual IEnumerable<IECInstance> GetFriendlyItemTypes()
        {
            return new List<IECInstance>();
        }

        /// <summary>
        /// Forgets the children found so far, so that they are asked for again.
        /// </summary>
        public void ResetChildrenFilled()
        {
            m_childrenFilled = false;
            m_children = null;
        }

        public virtual void SupressRefresh()
        {
        }

        /// <summary>
        /// Called when the node's object was added, changed or deleted: its children are asked for again.
        /// </summary>
        public virtual void OnPropertyChange(ChangeSetElementState state)
        {
            ResetChildrenFilled();
        }

        /// <summary>
        /// The node's own actions; none by default. The result is a status.
        /// </summary>
        protected virtual int GetActionList(object navigatorNode, IList<Action> actionList)
        {
            return 0;
        }

        /// <summary>
        /// The actions common to several nodes; by default the node's own actions.
        /// </summary>
        protected virtual int GetMultiActionList(IList<NavObject> nodes, IList<Action> actionList)
        {
            return GetActionList(this, actionList);
        }

        int IActionGenerator.GetActionList(object nodeIn, IList<Action> actionArrayOut)
        {
            return GetActionList(nodeIn, actionArrayOut);
        }

        int IActionGenerator.GetMultiActionList(IList<NavObject> nodesIn, IList<Action> actionArrayOut)
        {
            return GetMultiActionList(nodesIn, actionArrayOut);
        }

        public override string ToString()
        {
            return GetName();
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing && InPool)
            {
                NavigatorNodePool.Instance.Remove(this);
            }
        }
    }

    /// <summary>
    /// The properties of the RootNavObject presentation class (the ids their property data holds).
    /// </summary>
    internal enum RootNavObjectProperties
    {
        RootName = 1,
    }

    /// <summary>
    /// Whether a root's tree shows check boxes.
    /// </summary>
    public enum RootNavObjectCheckboxSupport
    {
        None,
    }
}
