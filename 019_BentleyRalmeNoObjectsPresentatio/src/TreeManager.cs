/*
 * Keeps a single registry of root navigator objects, keyed by root name, and drives their reloads
 * when the object space, the active model or individual objects change. RegisterRoot skips roots
 * named in the BC_FILTER_TREES setting, gives each remaining root its own isolated object space
 * when one exists, and stores it in a RootBucket that marks it as a root node. RefreshRoots clears
 * each root's pooled nodes, disposes its space and rebuilds it from the new space. ObjectChanged
 * and ActiveModelChange only schedule tree reloads on the roots they match.
 */
using Bentley.RalmeNo.ObjectStore;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects.Presentation
    {
    using Bentley.RalmeNo.ResourceManager;
    using Bentley.RalmeNo.UI.Controls;
    using Bentley.EC.Persistence;
    using System;
    using System.Collections.Generic;
    using System.Linq;


    // THREADING: This entire class expects to run on the UI thread.
    internal class TreeManager
        {
        /// <summary>
        /// Created lazily by Instance with no locking, which relies on every caller being on the UI
        /// thread.
        /// </summary>
        private static TreeManager s_instance;

        private Dictionary<string, RootBucket> m_roots;
        /// <summary>
        /// Stays true until the end of the first RefreshRoots call, so that first refresh sends no
        /// Added notifications to related nav objects.
        /// </summary>
        private bool firstTime = true;

        private TreeManager()
            {
            m_roots = new Dictionary<string, RootBucket>();
            }

        internal static string GetBaseTreeProviderName(NavObject navObject)
            {
            return string.Empty;
            }

        #region Public Interface

        public static TreeManager Instance
            {
            get
                {
                if (null == s_instance)
                    s_instance = new TreeManager();

                return s_instance;
                }
            }

        public void RegisterRoot(RootNavObject root, IStringLocalizer stringLocalizer)
            {
            // The setting is a semicolon-separated list of root names; for example "A;B" splits
            // into A and B, and a root named B is then never registered.
            string filterTrees = NamedSettings.GetExpandedVariable("BC_FILTER_TREES");
            filterTrees = filterTrees ?? string.Empty; // Make sure it's not null.

            if (!filterTrees.Split(';').Contains(root.RootName))
                {
                if (null != ObjectHandlerManager.Instance.ObjectSpace)
                    {
                    // The isolated space becomes the root's own and is later disposed by
                    // RefreshRoots.
                    IObjectSpace rootObjectSpace = ObjectHandlerManager.Instance.ObjectSpace.GetIsolated();
                    root.Initialize(rootObjectSpace, root.RootName, null, root.RootName, null);
                    }

                RootBucket rootBucket = new RootBucket(root.RootName, root, stringLocalizer);
                // Dictionary.Add throws ArgumentException if the same root name is registered
                // twice.
                m_roots.Add(root.RootName, rootBucket);
            }

            }


        public IList<RootNavObject> GetAllRootNodes()
            {
            IList<RootNavObject> allRoots = new List<RootNavObject>();

            foreach (var root in m_roots.Values)
                {
                // Each root's connection is established before the root is handed out.
                root.NavObject.GetConnection();
                allRoots.Add(root.NavObject);
                }

            return allRoots;
            }

        public RootNavObject GetRoot(string rootName)
            {
            // The indexer throws KeyNotFoundException for a name that was never registered,
            // including one skipped by the filter setting.
            var root = m_roots[rootName].NavObject;
            root.GetConnection();
            return root;
            }

        public void CheckRestoreDefaultSelectionProvider()
            {
            }

        public void RefreshRoots(IObjectSpace objectSpace)
            {
            CheckRestoreDefaultSelectionProvider();

            foreach (var root in m_roots.Values)
                {
                // Pooled nodes are removed while the old space is still live, then the space is
                // disposed and cleared, so a root is left with no space rather than a disposed one
                // when objectSpace is null.
                NavigatorNodePool.Instance.RemoveAll(root.Name, root.NavObject.ObjectSpace);

                if (null != root.NavObject.ObjectSpace)
                    root.NavObject.ObjectSpace.Dispose();
                root.NavObject.SetObjectSpace(null);

                if (null != objectSpace)
                    {
                    root.NavObject.Initialize(objectSpace.GetIsolated(), root.Name, null, root.Name, null);

                    // On later refreshes, every nav instance reached backward from the root
                    // through the NavObjectToNavObject relationship is told it was Added; related
                    // instances that are not PresentationLightweightInstanceBase are skipped.
                    if (!firstTime && NavObject.HasECInstance(root.NavObject))
                        {
                        foreach (var relatedECInstance in root.NavObject.ECInstance.GetRelationshipInstances().GetRelatedInstances(ObjectHandlerManager.Instance.NavObjectToNavObject, Bentley.ECObjects.Schema.RelatedInstanceDirection.Backward, NavObject.GetNavObjectClass()))
                            {
                            var lightweightInstance = relatedECInstance as PresentationLightweightInstanceBase;
                            if (null != lightweightInstance)
                                (lightweightInstance.InstanceData as NavObject).OnPropertyChange(ChangeSetElementState.Added);
                            }
                        }
                    }
                }

            firstTime = false;
            }

        public void ActiveModelChange()
            {
            foreach (var root in m_roots.Values)
                {
                // Only roots that ask for it are reloaded; the others keep their current tree.
                if (root.NavObject.RequiresReloadOnActiveModelChange)
                    root.NavObject.ScheduleNavigatorTreeReload();
                }
            }

        internal bool ElementInfoIsVisible
            {
            get
                {
                return true;
                }
            }
        #endregion
        /// <summary>
        /// For each root named in treeNames, Added events are handled with the add flags, Deleted
        /// and Updated events with the change flags, and any other action is ignored. A null
        /// ObjectType always triggers a reload. For example, an Updated event of type X reaches
        /// continue, with no reload, when RequiresReloadOnChange and RequiresReloadOnChangeOf(X)
        /// are both false.
        /// </summary>
        internal void ObjectChanged(IList<string> treeNames, ObjectChangeEventArgs eventArgs)
            {
            foreach (var root in m_roots.Values)
                {
                if (treeNames.Contains(root.NavObject.RootName))
                    {
                    if (ChangeSetElementState.Added == eventArgs.ObjectChangeInfo.Action)
                        {
                            if ((null != eventArgs.ObjectChangeInfo.ObjectType) && !root.NavObject.RequiresReloadOnAdd)
                            {
                                if (!root.NavObject.RequiresReloadOnAddOf(eventArgs.ObjectChangeInfo.ObjectType))
                                {
                                    // Moves on to the next root without scheduling a reload for
                                    // this one.
                                    continue;
                                }
                            }
                            root.NavObject.ScheduleNavigatorTreeReload();
                        }
                        else if ((ChangeSetElementState.Deleted == eventArgs.ObjectChangeInfo.Action) ||
                                (ChangeSetElementState.Updated == eventArgs.ObjectChangeInfo.Action))
                        {
                            if ((null != eventArgs.ObjectChangeInfo.ObjectType) && !root.NavObject.RequiresReloadOnChange)
                            {
                                if (!root.NavObject.RequiresReloadOnChangeOf(eventArgs.ObjectChangeInfo.ObjectType))
                                {
                                    continue;
                                }
                            }
                            root.NavObject.ScheduleNavigatorTreeReload();
                        }
                    }
                }
            }

        /// <summary>
        /// Ties a registered root to its name and localizer; the constructor sets IsRootNode on the
        /// nav object so it is marked as a tree root.
        /// </summary>
        private class RootBucket
            {
            public string Name;
            public RootNavObject NavObject;
            public IStringLocalizer StringLocalizer;

            public RootBucket(string name, RootNavObject navObject, IStringLocalizer stringLocalizer)
                {
                Name = name;
                this.NavObject = navObject;
                this.NavObject.IsRootNode = true;
                this.StringLocalizer = stringLocalizer;
                }
            }
        }
    }
