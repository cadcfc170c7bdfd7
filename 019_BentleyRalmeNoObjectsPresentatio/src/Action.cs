using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.ResourceManager;

namespace Bentley.RalmeNo.Objects.Presentation
    {
    /// <summary>
    /// Represents user actions that can be performed on a cif arrangement
    /// </summary>
    /// <remarks>
    /// This structure allows for actions to be added to the navigator and other UI controls
    /// without having to direct changes through each one.
    /// </remarks>
    public abstract class Action
        {
        private string m_actionName;
        private string m_displayName;
        private IList<IActionGenerator> m_actionGenerators = new List<IActionGenerator>();
        private uint m_group;
        private uint m_priority;
        private bool m_isEnabled = true;
        private Action m_parentAction;
        private IStringLocalizer m_stringLocalizer;
        private string m_imageName;
        private bool m_isNewItemAndWantsEditMode = false;

        /// <summary>
        /// Wraps the single generator in a one-item list, so ActionGenerators always yields exactly
        /// one entry here, even if that entry is null.
        /// </summary>
        internal Action(string actionName, string displayNameResourceString, uint group, uint groupPriority, Action parentAction, IStringLocalizer stringLocalizer, IActionGenerator actionGenerator, bool isNewItemAndWantsEditMode = false)
            {
            m_actionName = actionName;
            m_displayName = displayNameResourceString;
            m_group = group;
            m_priority = groupPriority;
            m_parentAction = parentAction;
            m_stringLocalizer = stringLocalizer;
            m_actionGenerators.Add(actionGenerator);
            m_isNewItemAndWantsEditMode = isNewItemAndWantsEditMode;
            }

        /// <summary>
        /// Copies the generators with ToList, so later changes to the caller's sequence do not
        /// reach this action; a null sequence throws here.
        /// </summary>
        internal Action(string actionName, string displayNameResourceString, uint group, uint groupPriority, Action parentAction, IStringLocalizer stringLocalizer, IEnumerable<IActionGenerator> actionGenerators, bool isNewItemAndWantsEditMode = false)
            {
            m_actionName = actionName;
            m_displayName = displayNameResourceString;
            m_group = group;
            m_priority = groupPriority;
            m_parentAction = parentAction;
            m_stringLocalizer = stringLocalizer;
            m_actionGenerators = actionGenerators.ToList();
            m_isNewItemAndWantsEditMode = isNewItemAndWantsEditMode;
            }
        /// <summary>
        /// Public entry point; subclasses put their work in DoIt, and this method adds nothing
        /// around it.
        /// </summary>
        public void ExecuteAction()
            {
            DoIt();
            }

        /// <summary>
        /// Gets the is new item and wants edit mode.  For new items in the navigator in edit mode, tells nav tree to put this item into edit mode after the new node action takes place.
        /// </summary>
        /// <value>The is new item and wants edit mode.  For new items in the navigator in edit mode, tells nav tree to put this item into edit mode after the new node action takes place.</value>
        public bool IsNewItemAndWantsEditMode => m_isNewItemAndWantsEditMode;

        /// <summary>
        /// Gets a string that identifies what action is being performed
        /// </summary>
        public string ActionName => m_actionName;

        /// <summary>
        /// Gets the display string for the action
        /// </summary>
        public string DisplayName
            {
            get
                {
                // With no localizer the stored resource name is shown as is, so the raw key
                // appears in the UI.
                if (m_stringLocalizer == null)
                    return m_displayName;
                else
                    return m_stringLocalizer.GetLocalizedString(m_displayName);
                }
            }

        /// <summary>
        /// Gets the order of the action shownin the ContextMenu or on the Title bar
        /// </summary>
        public uint Priority => m_priority;

        /// <summary>
        /// Gets the Action this action is a child of
        /// </summary>
        public Action ParentAction => m_parentAction;

        /// <summary>
        /// Gets the string localizer used for the display name
        /// </summary>
        public IStringLocalizer StringLocalizer => m_stringLocalizer;

        /// <summary>
        /// Gets the objects performing Generating the list of actions
        /// </summary>
        public IEnumerable<IActionGenerator> ActionGenerators => m_actionGenerators;

        /// <summary>
        /// Gets or sets a flag indicating if the action can be performed at this time
        /// </summary>
        public bool IsEnabled
            {
            get
                {
                return m_isEnabled;
                }
            set
                {
                m_isEnabled = value;
                }
            }

        /// <summary>
        /// Called only through ExecuteAction; runs the action's work against its generators.
        /// </summary>
        protected abstract void DoIt();

        /// <summary>
        /// Image name for context menus.
        /// </summary>
        public string ImageName
            {
            get { return m_imageName; }
            set { m_imageName = value; }
            }
        }
    }
