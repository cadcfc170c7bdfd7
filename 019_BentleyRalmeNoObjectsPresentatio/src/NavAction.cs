using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.ResourceManager;

namespace Bentley.RalmeNo.Objects.Presentation
    {
    /// <summary>
    /// Represents user actions that can be performed on a cif arrangement
    /// </summary>
    /// <remarks>
    /// This structure allows for actions to be added to the navigator and other UI controls
    /// without having to direct changes through each one.
    /// <para>
    /// To use this class add a Resource file (ex: Foo.resx) this project
    /// <code>
    ///     <data name="ToolFrameSettings_Basics_DisplayName" xml:space="preserve">
    ///          <value>Basic</value>
    ///     </data>
    /// </code>
    /// </para>
    /// </remarks>
    public class NavAction : Action
        {
        private NavActionFunction m_actionFunction;
        private bool m_requiresReLoad;

        /// <summary>
        /// Constructor for a NavAction that has a single ActionGenerator
        /// </summary>
        /// <param name="actionName">Unique name for action</param>
        /// <param name="displayNameResourceString">Text string that will be displayed in the UI. If the resourceString is null or empty string the actionName will be used as the display string</param>
        /// <param name="actionFunction">Function that will be executed</param>
        /// <param name="group">This denotes which group of options within a ContextMenu should this opiton appear</param>
        /// <param name="groupPriority">This denotes order within a ContextMenu should this opiton appear</param>
        /// <param name="parentAction">Represents a menu option that which may contain other menu options</param>
        /// <param name="stringLocalizer">Finds the string corresponding to an id in the resource and format it with the specified arguments</param>
        /// <param name="actionGenerator">Class that will generate the Actions for each element</param>
        /// <param name="isNewItemAndWantsEditMode">For new items in the navigator in edit mode, tells nav tree to put this item into edit mode after the new node action takes place.</param>
        /// <param name="requiresReLoad">if true, tells action to re-declare nav objects available after be deleted</param>
        public NavAction(string actionName, string displayNameResourceString, NavActionFunction actionFunction, uint group, uint groupPriority, NavAction parentAction, IStringLocalizer stringLocalizer, NavObject actionGenerator, bool isNewItemAndWantsEditMode = false, bool requiresReLoad = false)
            : base(actionName, displayNameResourceString, group, groupPriority, parentAction, stringLocalizer, actionGenerator, isNewItemAndWantsEditMode)
            {
            m_actionFunction = actionFunction;
            m_requiresReLoad = requiresReLoad;
            }

        /// <summary>
        /// Constructor for a NavAction that has a list of ActionGenerators
        /// </summary>
        /// <param name="actionName">Unique name for action</param>
        /// <param name="displayNameResourceString">Text string that will be displayed in the UI. If the resourceString is null or empty string the actionName will be used as the display string</param>
        /// <param name="actionFunction">Function that will be executed</param>
        /// <param name="group">This denotes which group of options within a ContextMenu should this opiton appear</param>
        /// <param name="groupPriority">This denotes order within a ContextMenu should this opiton appear</param>
        /// <param name="parentAction">Represents a menu option that which may contain other menu options</param>
        /// <param name="stringLocalizer">Finds the string corresponding to an id in the resource and format it with the specified arguments</param>
        /// <param name="actionGenerators">Class list that will generate the Actions for each element</param>
        /// <param name="isNewItemAndWantsEditMode">For new items in the navigator in edit mode, tells nav tree to put this item into edit mode after the new node action takes place.</param>
        /// <param name="requiresReLoad">if true, tells action to re-declare nav objects available after be deleted</param>
        public NavAction(string actionName, string displayNameResourceString, NavActionFunction actionFunction, uint group, uint groupPriority, NavAction parentAction, IStringLocalizer stringLocalizer, IList<NavObject> actionGenerators, bool isNewItemAndWantsEditMode = false, bool requiresReLoad = false)
            : base(actionName, displayNameResourceString, group, groupPriority, parentAction, stringLocalizer, actionGenerators, isNewItemAndWantsEditMode)
            {
            m_actionFunction = actionFunction;
            m_requiresReLoad = requiresReLoad;
            }

        /// <summary>
        /// Executes the pre-defined action
        /// </summary>
        protected override void DoIt()
            {
            // The selection manager is fetched only for actions that need reload; when it stays
            // null the selection-saving block and the restore loop below do nothing.
            ISelectionSetManager selectionManager = m_requiresReLoad ? ServiceManager.Instance.GetService<ISelectionSetManager>() : null;
            // Holds keys taken off the selection set so they can be put back after the action
            // runs.
            IList<ObjectKey> removedKeys = new List<ObjectKey>();

            IList<NavObject> navObjects = new List<NavObject>();
            foreach (IActionGenerator actionGenerator in ActionGenerators)
                {
                // Only generators that are NavObjects are passed to the function; other generators
                // are skipped silently.
                NavObject navObject = actionGenerator as NavObject;
                if (navObject != null)
                    {
                    navObjects.Add(navObject);

                    // keep key object list to re-establish to cif selection set, if those objects were place there
                    if (selectionManager != null && navObject.Root == null)  // object is a child of another, may have been desclared if parent is detroyed
                        {
                        if (navObject.Parent != null && navObject.Parent.ObjectReference != null)   // is a child, save a key if our parent is on selection set.
                            {
                            // The key is looked up through the object space's tracker; the cast
                            // throws if the object space is not an IObjectTracker.
                            ObjectKey key = ((IObjectTracker)navObject.ObjectSpace).GetObjectKey(navObject.Parent.ObjectReference); // will tell me if my parent is in ECSelection
                            if (selectionManager.Contains(key))
                                {
                                // The parent's key is removed before the action runs and re-added
                                // after it, so the parent stays selected.
                                selectionManager.RemoveObject(key);
                                // Several children can share one parent; the check keeps the key
                                // once, so it is re-added only once.
                                if (!removedKeys.Contains(key))
                                    removedKeys.Add(key);
                                }
                            }
                        }
                    }
                }
            // Runs the function with every NavObject generator; the selection is restored only
            // after it returns. If it throws, removed keys are not re-added.
            m_actionFunction(this, navObjects);
            // removedKeys can be non-empty only when selectionManager was fetched, so
            // selectionManager is never null inside this loop.
            foreach (ObjectKey key in removedKeys)
                selectionManager.AddObject(key);
            }

        /// <summary>
        /// Get or Sets the function that will be executed
        /// </summary>
        public NavActionFunction ActionFunction
            {
            get { return m_actionFunction; }
            set { m_actionFunction = value; }
            }


        /// <summary>
        /// Get Flag to re-declare Navogiects if delected.  Generally used for linking
        /// </summary>
        public bool RequiresReload
            {
            get { return m_requiresReLoad; }
            }
        }
    }
