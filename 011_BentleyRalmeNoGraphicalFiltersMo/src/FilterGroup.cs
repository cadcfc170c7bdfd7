using Bentley.RalmeNo.Model;
using System.Collections;

namespace Bentley.RalmeNo.GraphicalFiltersModel
{
    /// <summary>
    /// Abstract FilterGroup class
    /// </summary>
    public abstract class FilterGroup : NamedEntityEmbedded
    {
        /// <summary>
        /// The list is untyped, so any object can be added; code reading it has to cast each item
        /// to Filter.
        /// </summary>
        private IList m_filterList = new ArrayList();

        private string m_copiedName = string.Empty;
        private bool m_copyFromActiveModel = true;

        #region Constructor - FilterGroup()
        /// <summary>
        /// Constructor 
        /// </summary>
        protected FilterGroup() { }
        #endregion

        #region FilterList
        /// <summary>
        /// Collection that stores the Filter objects.
        /// </summary>
        public IList FilterList { get { return m_filterList; } set { m_filterList = value; } }
        #endregion

        #region Rename Filter
        /// <summary>
        /// RenameFilter()
        /// </summary>
        /// <param name="newName"></param>
        public void RenameFilter(string newName)
        {
            // Important to have the check for null before the invoke below!
            if (OnRename != null)
                OnRename(this, new OnRenameEventArgs(newName));
        }

        /// <summary>
        /// Event for renaming filter group
        /// </summary>
        public event Filter.OnRenameEventHandler OnRename;
        #endregion Rename Filter



        /// <summary>
        /// The Name given to a filter that is set to be Copied.
        /// </summary>
        public string CopiedName { get { return m_copiedName; } set { m_copiedName = value; } }

        /// <summary>
        /// The flag used to check if the Copy is from the Active Model of not.
        /// </summary>
        public bool IsCopyFromActiveModel { get { return m_copyFromActiveModel; } set { m_copyFromActiveModel = value; } }

        /// <summary>
        /// FilterGroup Copy Method.
        /// </summary>
        /// <param name="targetFilterGroup"></param>
        /// <returns></returns>
        public FilterGroup Copy(FilterGroup targetFilterGroup)
        {
            // The whole copy is left to the subclass, and the base adds no shared state of its
            // own.
            FilterGroup copiedFilterGroup = OnCopy(targetFilterGroup);

            return copiedFilterGroup;
        } // Copy - Is Public
        #region OnCopy - abstract
        /// <summary>
        /// OnCopy - abstract
        /// </summary>
        protected abstract FilterGroup OnCopy(FilterGroup targetFilterGroup);
        #endregion OnCopy - abstract

        #region Initialise
        /// <summary>
        /// Initialise
        /// </summary>
        /// <remarks>
        /// initialise properties.
        /// </remarks>
        public abstract void Initialise();
        #endregion
    } // FilterGroup Class
} // FilterGroup
