/*
 * Base class for the root node of a navigator tree. It binds a tree definition found by TreeId to
 * a repository connection, an object space and the global selection. GetConnection binds lazily:
 * it subscribes to the tree's dispose, drag-drop and refresh events, registers for multi-select
 * key events, then fires TreeCreated. Selection events and CurrentSelection narrow the selected
 * display items to nav objects under this root. When the tree is disposed, td_Disposed clears
 * matching selection, releases the object space and subscriptions, and fires TreeDestroyed, so a
 * later GetConnection can bind again.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Bentley.EC.Controls;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Repository;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Objects.Presentation
{
    public abstract class RootNavObject : NavObject, IEventHookHandler, ISequenceOfChange
    {
        /// <summary>
        /// Shorthand for the five-argument Initialize, passing null for its third and fifth
        /// arguments.
        /// </summary>
        protected void Initialize(IObjectSpace objectSpace, string name, string treeName)
        {
            Initialize(objectSpace, name, null, treeName, null);
        }

        private Bentley.ECSystem.Repository.RepositoryConnection m_connection;

        /// <summary>
        /// Set only once GetConnection binds a tree; it holds the one application name this root
        /// listens to through the event hook, and is null before that.
        /// </summary>
        private string[] m_appTypes;

        public string[] ApplicationTypes
        {
            get { return m_appTypes; }
        }

        private TreeDefinition m_tree;
        /// <summary>
        /// True only between a successful binding in GetConnection and disposal of that tree.
        /// </summary>
        public bool HasTree { get { return null != m_tree; } }

        public event EventHandler BeforeObjectChangedSequence;
        public event EventHandler AfterObjectChangedSequence;
        public abstract string RootName { get; }
        public abstract string TreeId { get; }
        public abstract RootNavObjectCheckboxSupport CheckboxSupport { get; }

        public override string UniqueTypeName
        {
            get
            {
                // Appends the root name after a colon, so two roots that share a base type name
                // are told apart by RootName.
                return base.UniqueTypeName + ":" + RootName;
            }
        }

        private void tree_DragDrop(object sender, DragEventArgs e)
        {
            // Forwards tree drag-drops to the overridable DragDrop, with this root as the target
            // nav object.
            DoDragDrop(sender, e, this);
        }

        #region IEventHookHandler Members

        /// <summary>
        /// Handles only multi-select key events from the multi-select application: for those it
        /// sets returnCode to 1 and returns the handler's result, which is true. For any other
        /// application or hook code it returns false and leaves returnCode untouched.
        /// </summary>
        public bool EventCallback(string application, int hookCode, object args, ref int returnCode)
        {
            if (application == Bentley.EC.AbstractUI.MultiSelectedEvent.APPLICATION)
            {
                if (hookCode == (int)Bentley.EC.AbstractUI.MultiSelectedEvent.Codes.KeyMultiSelect)
                {

                    returnCode = 1;
                    return HandleSelectionEvent(args);
                }
            }
            return false;
        }

        private bool HandleSelectionEvent(object eventArgs)
        {
            // A direct cast, so args of any other type throw InvalidCastException.
            Bentley.EC.AbstractUI.KeyMultiSelectedEvent ksme = (Bentley.EC.AbstractUI.KeyMultiSelectedEvent)eventArgs;

            IEnumerable<Bentley.EC.AbstractUI.AUIDisplayItem> s = null;
            if (null != ksme.SelectionControl)
            {
                s = ksme.SelectionControl.SelectedDisplayItems;
            }

            List<NavObject> navs = new List<NavObject>();
            if (null != s)
            {
                foreach (Bentley.EC.AbstractUI.AUIDisplayItem item in s)
                {
                    // Keeps only lightweight instances of the nav object class whose data is a nav
                    // object under this exact root object; items from other roots are dropped.
                    if (null != item.IECInstance && item.IECInstance.ClassDefinition.Is(NavObject.GetNavObjectClass()))
                    {
                        LightweightInstance li = item.IECInstance as LightweightInstance;
                        if (null != li)
                        {
                            NavObject no = li.InstanceData as NavObject;
                            if (null != no && no.Root == this)
                            {
                                navs.Add(no);
                            }
                        }

                    }
                }
            }

            // Called even when nothing matched, so overrides see an empty sequence rather than no
            // call.
            DoSelectionChanged(navs);
            return true;
        }

        #endregion

        public Bentley.ECSystem.Repository.RepositoryConnection GetConnection()
        {
            // Searches only while no connection is held, a TreeId is set and the provider exposes
            // tree definitions. Once a tree is bound, later calls just return the cached
            // connection; if no definition matches, the result stays null.
            if (null == m_connection && !string.IsNullOrEmpty(TreeId) && null != ObjectHandlerManager.Instance.HandlerProvider.TreeDefinitions)
            {
                foreach (TreeDefinition td in ObjectHandlerManager.Instance.HandlerProvider.TreeDefinitions)
                {
                    if (td.TreeId == TreeId)
                    {
                        m_connection = td.Connection;

                        // Detaches from a previously held tree before binding the new one, so
                        // handlers and the event hook are not registered twice.
                        if (null != m_tree)
                        {
                            m_tree.OnTreeDefinitionRefresh -= new OnTreeDefinitionRefreshHandler(m_tree_OnTreeDefinitionRefresh);
                            m_tree.DragDrop -= new DragEventHandler(tree_DragDrop);
                            m_tree.Disposed -= this.td_Disposed;
                            EventHookManager.UnregisterEventHook(this);
                        }
                        m_tree = td;
                        m_tree.Disposed += this.td_Disposed;
                        m_tree.DragDrop += new DragEventHandler(tree_DragDrop);
                        m_tree.OnTreeDefinitionRefresh += new OnTreeDefinitionRefreshHandler(m_tree_OnTreeDefinitionRefresh);
                        // The single application name returned by ApplicationTypes, matching the
                        // filter in EventCallback.
                        m_appTypes = new string[1];
                        m_appTypes[0] = Bentley.EC.AbstractUI.MultiSelectedEvent.APPLICATION;
                        EventHookManager.RegisterEventHook(this);

                        // Runs after the connection and tree are set, so TreeCreated overrides can
                        // use them along with the object space that DoTreeCreated prepares.
                        DoTreeCreated();
                        break;
                    }
                }
            }

            return m_connection;
        }

        private void m_tree_OnTreeDefinitionRefresh(TreeDefinition sender)
        {
        }

        public override void SupressRefresh()
        {
        }

        /// <summary>
        /// Marks the bound tree's content as out of date, or clears that mark; with no tree bound
        /// the call does nothing.
        /// </summary>
        public void SupressHierarchycalUpdate(bool value)
        {
            if (null != m_tree)
            {
                m_tree.ContentOutOfDate = value;
            }
        }

        /// <summary>
        /// True only when a tree is bound and its content is marked out of date.
        /// </summary>
        public bool IsTreeUpdateSupressed()
        {
            return (null != m_tree && m_tree.ContentOutOfDate);
        }
        private void td_Disposed(object sender, EventArgs e)
        {
            // Clears the global selection if any selected item is a nav object under this root,
            // since those nodes are about to go away.
            Bentley.EC.Controls.SelectionInfo si =
                SelectionManager.Instance().GetSelection(Bentley.DgnPlatformNET.ECPresentationNET.GlobalSelectionHelper.EventHub);
            if (null != si)
            {
                if (null != si.SelectionControl && null != si.SelectionControl.SelectedDisplayItems)
                {
                    foreach (Bentley.EC.AbstractUI.AUIDisplayItem item in si.SelectionControl.SelectedDisplayItems)
                    {
                        if (null != item.IECInstance && item.IECInstance.ClassDefinition.Is(NavObject.GetNavObjectClass()))
                        {
                            LightweightInstance li = item.IECInstance as LightweightInstance;
                            if (null != li)
                            {
                                NavObject no = li.InstanceData as NavObject;
                                if (null != no && no.Root == this)
                                {
                                    SelectionManager.Instance().ClearSelection(Bentley.DgnPlatformNET.ECPresentationNET.GlobalSelectionHelper.EventHub);
                                }
                            }

                        }
                    }
                }
            }

            // Tear-down order: drop pooled nodes for this root and object space, unhook the tree,
            // dispose and clear the object space, then reset children and notify subclasses last.
            NavigatorNodePool.Instance.RemoveAll(RootName, ObjectSpace);
            if (null != m_tree)
            {
                m_tree.OnTreeDefinitionRefresh -= new OnTreeDefinitionRefreshHandler(m_tree_OnTreeDefinitionRefresh);
                m_tree.Disposed -= this.td_Disposed;
                m_tree.DragDrop -= new DragEventHandler(tree_DragDrop);
                m_tree = null;
            }
            m_connection = null;
            if (null != ObjectSpace)
            {
                ObjectSpace.Dispose();
            }
            SetObjectSpace(null);
            ResetChildrenFilled();
            DoTreeDestroyed();
        }

        ~RootNavObject()
        {
            m_connection = null;

            if (null != m_tree)
            {
                m_tree.DragDrop -= new DragEventHandler(tree_DragDrop);
                m_tree.OnTreeDefinitionRefresh -= new OnTreeDefinitionRefreshHandler(m_tree_OnTreeDefinitionRefresh);
                EventHookManager.UnregisterEventHook(this);
            }
            m_tree = null;
        }

        public virtual System.Windows.Forms.TreeViewDrawMode DrawMode
        {
            get
            {
                return System.Windows.Forms.TreeViewDrawMode.Normal;
            }
        }

        public virtual bool RequiresReloadOnAdd
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// The default ignores the type and uses RequiresReloadOnAdd; the change variant below does
        /// the same with RequiresReloadOnChange.
        /// </summary>
        public virtual bool RequiresReloadOnAddOf(System.Type typeOfObjectAdded)
        {
            return RequiresReloadOnAdd;
        }

        public virtual bool RequiresReloadOnChangeOf(System.Type typeOfObjectChanged)
        {
            return RequiresReloadOnChange;
        }

        public virtual bool RequiresReloadOnChange
        {
            get
            {
                return false;
            }
        }

        public virtual bool RequiresReloadOnActiveModelChange
        {
            get
            {
                return false;
            }
        }

        public virtual bool RequiresReloadOnUndoRedoFinished
        {
            get
            {
                return false;
            }
        }

        internal void ScheduleNavigatorTreeReload()
        {
            NavigatorTreeReload();
        }

        /// <summary>
        /// Triggers a tree refresh event for the bound connection; before GetConnection has bound a
        /// tree, or after disposal, nothing happens.
        /// </summary>
        public void NavigatorTreeReload()
        {
            if (null != m_connection)
            {
                new Bentley.EC.AbstractUI.TreeRefreshEvent(m_connection).Trigger(false);
            }
        }

        internal void DoSelectionChanged(IEnumerable<NavObject> navObjects)
        {
            OnSelectionChanged(navObjects);
        }

        /// <summary>
        /// Built fresh on each read from the global selection. Unlike HandleSelectionEvent, a node
        /// matches when its root has the same TreeId and RootName, not only when it is this exact
        /// object.
        /// </summary>
        public IEnumerable<NavObject> CurrentSelection
        {
            get
            {
                Bentley.EC.Controls.SelectionInfo si =
                    SelectionManager.Instance().GetSelection(Bentley.DgnPlatformNET.ECPresentationNET.GlobalSelectionHelper.EventHub);
                List<NavObject> navs = new List<NavObject>();
                if (null != si)
                {
                    if (null != si.SelectionControl && null != si.SelectionControl.SelectedDisplayItems)
                    {
                        foreach (Bentley.EC.AbstractUI.AUIDisplayItem item in si.SelectionControl.SelectedDisplayItems)
                        {
                            if (null != item.IECInstance && item.IECInstance.ClassDefinition.Is(NavObject.GetNavObjectClass()))
                            {
                                LightweightInstance li = item.IECInstance as LightweightInstance;
                                if (null != li)
                                {
                                    NavObject no = li.InstanceData as NavObject;
                                    if (null != no && no.Root.TreeId == this.TreeId && no.Root.RootName == this.RootName)
                                    {
                                        navs.Add(no);
                                    }
                                }

                            }
                        }
                    }
                }
                return navs;
            }
        }

        protected virtual void OnSelectionChanged(IEnumerable<NavObject> navObjects)
        {
            // Acts only when element info is visible. It scans for the first nav object whose
            // reference is a System.Type that can have properties, or whose reference type has
            // registered properties. On a match it queues one sync keyin naming this tree provider
            // at the end of the input queue.
            if (null != navObjects && TreeManager.Instance.ElementInfoIsVisible)
            {
                bool doPropertiesSync = false;
                foreach (NavObject nav in navObjects)
                {
                    if (null != nav.ObjectReference)
                    {
                        if (nav.ObjectReference is System.Type && nav.CanHaveProperty || ObjectHandlerManager.Instance.HasProperties(nav.ObjectReference.GetType()))
                        {
                            doPropertiesSync = true;
                            break;
                        }
                    }
                }

                if (doPropertiesSync)
                {
                    ObjectHandlerManager.Instance.InputManager.SendKeyinAsync(@"ELEMENT INFO SYNCHBYSELECTEDNODES " + this.TreeProviderName, InputQueuePosition.End);
                }
            }
        }

        public virtual bool WantSelectionPropertyValueEdits(IEnumerable<IECPropertyValue> properties)
        {
            return false;
        }

        /// <summary>
        /// Begin and End are paired: Begin opens a transaction group and then raises
        /// BeforeObjectChangedSequence, while End raises AfterObjectChangedSequence and then closes
        /// the group, so handlers run inside the group. Without a bound tree both calls do nothing.
        /// </summary>
        public void BeginSequenceOfChanges()
        {
            if (HasTree)
            {
                TransactionManagerExtension.StartTransactionGroup();
                OnBeginSequenceOfChanges();
            }
        }

        public void EndSequenceOfChanges()
        {
            if (HasTree)
            {
                OnEndSequenceOfChanges();
                TransactionManagerExtension.EndTransactionGroup();
            }
        }

        public virtual void OnBeginSequenceOfChanges()
        {
            if (null != BeforeObjectChangedSequence)
            {
                BeforeObjectChangedSequence(this, new EventArgs());
            }
        }

        public virtual void OnEndSequenceOfChanges()
        {
            if (null != AfterObjectChangedSequence)
            {
                AfterObjectChangedSequence(this, new EventArgs());
            }
        }

        /// <summary>
        /// These internal entry points let the tree's events reach the protected overridables; the
        /// default drag handlers do nothing.
        /// </summary>
        internal void DoDragDrop(object sender, DragEventArgs e, NavObject navObject)
        {
            DragDrop(sender, e, navObject);
        }

        protected virtual void DragDrop(object sender, DragEventArgs e, NavObject navObject)
        {

        }

        internal void DoDragOver(object sender, DragEventArgs e, NavObject navObject)
        {
            DragOver(sender, e, navObject);
        }

        protected virtual void DragOver(object sender, DragEventArgs e, NavObject navObject)
        {

        }

        internal void DoTreeCreated()
        {
            // When the root has no object space or its current one is disposed, it takes the
            // result of GetIsolated on the manager's object space. TreeCreated is called even if
            // the manager has no object space.
            if (null == ObjectSpace || ObjectSpace.IsDisposed)
            {
                if (null != ObjectHandlerManager.Instance.ObjectSpace)
                {
                    SetObjectSpace(ObjectHandlerManager.Instance.ObjectSpace.GetIsolated());
                }
            }

            TreeCreated();
        }

        protected virtual void TreeCreated()
        {

        }

        internal void DoTreeDestroyed()
        {
            TreeDestroyed();
        }

        protected virtual void TreeDestroyed()
        {

        }

        private static PresentationLightweightClass s_rootNavObjectClass;

        public static LightweightClass GetRootNavObjectClass()
        {
            // Builds the lightweight class on first call and caches it in a static field. The
            // class derives from the nav object class and adds one read-only, hidden RootName
            // string property backed by GetString and SetString.
            if (null == s_rootNavObjectClass)
            {
                string rootNavObjectClassName = StringLocalizer.Instance.GetLocalizedString("RootNavObject");
                s_rootNavObjectClass = new PresentationLightweightClass("RootNavObject", NavObject.GetNavObjectClass());
                s_rootNavObjectClass.DisplayLabel = rootNavObjectClassName;

                LightweightStringType.ValueDelegate valueDelegate = new LightweightStringType.ValueDelegate(GetString);
                LightweightStringType.SetDelegate setDelegate = new LightweightStringType.SetDelegate(SetString);
                LightweightStringType strType = new LightweightStringType(valueDelegate, setDelegate);

                LightweightProperty rootNameProperty = new LightweightProperty("RootName", strType, (int)RootNavObjectProperties.RootName);
                rootNameProperty.IsReadOnly = true;
                ECPropertyPane.HideProperty(rootNameProperty);

                s_rootNavObjectClass.Add(rootNameProperty);
            }

            return s_rootNavObjectClass;
        }

        private static string GetString(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // The property data carries the RootNavObjectProperties value given to the property at
            // creation; any other property yields an empty string.
            if ((int)RootNavObjectProperties.RootName == (int)propertyData)
            {
                return (instanceData as RootNavObject).RootName;
            }
            return string.Empty;
        }

        private static void SetString(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {

        }
    }
}
