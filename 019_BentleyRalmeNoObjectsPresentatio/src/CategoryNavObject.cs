namespace Bentley.RalmeNo.Objects.Presentation
{
    #region Using

    using Bentley.RalmeNo.Formatting;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.Application;
    using Bentley.RalmeNo.Objects.Application.MetaData;
    using Bentley.RalmeNo.Objects.Impl;
    using Bentley.RalmeNo.Objects.Data;
    using Bentley.RalmeNo.Objects.Data.Impl;
    using Bentley.RalmeNo.ResourceManager;
    using Bentley.RalmeNo.Graphics;
    using Bentley.RalmeNo.CadSystem;
    using Bentley.GeometryNET;
    using Bentley.ECObjects;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using Bentley.ECSystem;
    using Bentley.EC.Controls;
    using Bentley.EC.Persistence;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Windows.Forms;
    using Bentley.RalmeNo.Objects.Presentation.Impl;

    #endregion

    /// <summary>
    /// Represents a Category NavObject
    /// </summary>
    public class CategoryNavObject : NavObject
    {
        #region Private Data

        /// <summary>
        /// Display name; replaced only when a rename action accepts the new name.
        /// </summary>
        private string m_name;
        /// <summary>
        /// Null means the node has no children at all, which differs from an empty sequence;
        /// CanHaveChildren depends on that difference.
        /// </summary>
        private IEnumerable m_children;
        private string m_iconName;
        private CategoryRenameAction m_renameAction;
        /// <summary>
        /// MaxValue is a sentinel for "not set", so SortPriority falls back to the base priority.
        /// </summary>
        private UInt32 m_sortPriority = UInt32.MaxValue;

        #endregion // Private Data

        #region Construction

        /// <summary>
        /// Create a Category NavObject.
        /// </summary>
        /// <param name="obj">obj</param>
        /// <param name="name">name of node</param>
        /// <param name="iconName">Icon of node</param>
        /// <param name="children">Child nodes. Return null for no children.</param>
        /// <param name="parent">Parent NavObject</param>
        /// <param name="sortPriorty">High value where this node appears</param>
        private CategoryNavObject(object obj, string name, string iconName, IEnumerable children, NavObject parent, UInt32 sortPriorty)
            : base(parent, obj)
        {
            m_name = name;
            m_children = children;
            m_iconName = iconName;
            m_sortPriority = sortPriorty;
        }

        /// <summary>
        /// Find or Create a category node
        /// </summary>
        /// <param name="obj">obj</param>
        /// <param name="name">name of node</param>
        /// <param name="iconName">Icon of node</param>
        /// <param name="children">Child nodes. Return null for no children.</param>
        /// <param name="parent">Parent NavObject</param>
        /// <returns></returns>
        public static CategoryNavObject FindOrCreate(object obj, string name, string iconName, IEnumerable children, NavObject parent)
        {
            // Passing MaxValue leaves the sort priority unset, so the base class ordering applies.
            return FindOrCreate(obj, name, iconName, children, parent, UInt32.MaxValue);
        }
        /// <summary>
        /// Find a category node if it exists or create one otherwise.
        /// </summary>
        /// <param name="obj">The object contained in this navigator node.</param>
        /// <param name="name">Name of navigator node.</param>
        /// <param name="iconName">Name of icon for navigator node.</param>
        /// <param name="children">Child nodes. Return null for no children.</param>
        /// <param name="parent">Parent NavObject.</param>
        /// <param name="sortPriorty">Higher value will appear closer to the top </param>
        /// <returns></returns>
        public static CategoryNavObject FindOrCreate(object obj, string name, string iconName, IEnumerable children, NavObject parent, UInt32 sortPriorty)
        {
            IObjectSpace objectSpace = parent.ObjectSpace;
            // Nodes are pooled under the type name plus the icon name, so categories that share an
            // object but use different icons stay separate entries.
            NavObject navObject = NavigatorNodePool.Instance.GetNavObject(parent.TreeProviderName,ref objectSpace, obj, typeof(CategoryNavObject).Name + iconName);
            if (null == navObject)
            {
                // A new node is built only on a pool miss; a pooled node keeps its original name,
                // children and priority, and the arguments given here are ignored.
                return new CategoryNavObject(obj, name, iconName, children, parent, sortPriorty);
            }
            else
            {
                // The pool key starts with this type's name, so the entry found should be a
                // CategoryNavObject; if it is some other type, null is returned.
                return navObject as CategoryNavObject;
            }
        }

        #endregion // Construction

        /// <summary>
        /// Return the Name of the Nav Object
        /// </summary>
        /// <returns>Name of the Nav Object</returns>
        public override string GetName()
        {
            return m_name;
        }

        /// <summary>
        /// Gets the UniqueTypeName
        /// </summary>
        public override string UniqueTypeName
        {
            // Matches the pool key used in FindOrCreate, so nodes with different icons count as
            // distinct types.
            get { return base.UniqueTypeName + m_iconName; }
        }

        /// <summary>
        /// Indicates whether the children of this node should always be sorted.
        /// </summary>        
        public override bool SortChildren
        {
            // Children keep the order the supplied sequence gives them.
            get { return false; }
        }

        /// <summary>
        /// Return the Name of the icon associated with this Nav Object.
        /// </summary>
        public override string IconName
        {
            get
            {
                if (null != m_iconName)
                    return m_iconName;

                return base.IconName;
            }
        }

        /// <summary>
        /// Returns true if the NavObject can have children.
        /// </summary>
        /// <returns></returns>
        public override bool CanHaveChildren()
        {
            // A non-null but empty sequence still reports that children are possible.
            return null != m_children;
        }

        /// <summary>
        /// The GetChildren method returns an IEnumerable to a sequence of child nodes of this node.
        /// </summary>
        /// <param name="childrenType"></param>
        /// <returns></returns>
        public override IEnumerable GetChildren(ChildrenType childrenType)
        {
            if (null != m_children)
            {
                // The sequence is enumerated again on every call, so a lazy sequence runs once per
                // request.
                foreach (var child in m_children)
                    yield return child;
            }
        }

        /// <summary>
        /// Gets the sortPriority; the higher number moves toward the top of the tree
        /// </summary>
        public override UInt32 SortPriority
        {
            get 
            {
                // A priority given as exactly MaxValue cannot be told apart from "unset", so it
                // always defers to the base.
                if (m_sortPriority == UInt32.MaxValue)
                    return base.SortPriority;
                return m_sortPriority; 
            }
        }

        /// <summary>
        /// Returns true if the NavObject can be renamed.
        /// </summary>
        /// <returns></returns>
        public override bool CanBeRenamed()
        {
            // Renaming is enabled only by assigning a RenameAction.
            return null != m_renameAction;
        }

        /// <summary>
        /// Rename the action
        /// </summary>
        public override void SetName(string newName)
        {
            if (null != m_renameAction)
            {
                // The action can change newName through ref; the node takes the value that
                // results, and keeps its old name if the action returns false.
                if (m_renameAction.Invoke(this, ref newName))
                {
                    m_name = newName;
                }
            }
        }

        /// <summary>
        /// Gets or sets the rename action.
        /// </summary>
        public CategoryRenameAction RenameAction
        {
            get { return m_renameAction; }
            set { m_renameAction = value; }
        }

        /// <summary>
        /// Called to find the available actions on this object. 
        /// </summary>
        /// <param name="navigatorNode">Object returned from FindOrCreate</param>
        /// <param name="actionList">The action list to modify.</param>
        /// <returns>Always returns 0</returns>
        protected override int GetActionList(object navigatorNode, IList<Action> actionList)
        {
            // The rename entry appears only for a renamable node that has an object space and
            // whose referenced object is writable there.
            if ( CanBeRenamed() && ObjectSpace != null  && !ObjectSpace.IsReadOnly(ObjectReference))
            {
                NavAction rename = new NavAction("RENAME",
                                                "Rename",
                                                new NavActionFunction(DoRenameAction),
                                                1, 1, null,
                                                StringLocalizer.Instance, this); // use StringLocalizer.Instance to translate the items
                rename.IsEnabled = true;
                actionList.Add(rename);
            }
            return 0;
        }

        /// <summary>
        /// Only the first selected node is edited inline; an empty or null selection returns -1.
        /// </summary>
        private static int DoRenameAction(NavAction sender, IList<NavObject> actionGeneratorArrayIn)
        {
            if (actionGeneratorArrayIn == null || actionGeneratorArrayIn.Count <= 0)
                return -1;
             
            actionGeneratorArrayIn[0].EditName();

            return 0;
        }
    }
}
