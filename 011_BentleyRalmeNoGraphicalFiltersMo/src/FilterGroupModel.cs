using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GraphicalFiltersModel
{
    /// <summary>
    /// Root Model of the graphical filters.
    /// </summary>
    public abstract class FilterGroupModel : DataSetModel
    {
        /// <summary>
        /// Each holder starts with a new ObjectHolder, so the holders are never null, but the sets
        /// inside stay null until Initialize places them.
        /// </summary>
        private IObjectHolder m_nameSetHolder = new ObjectHolder();
        private IObjectHolder m_filterNameSetHolder = new ObjectHolder();
        private string m_name = string.Empty;
        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public FilterGroupModel() {}
        #endregion

        #region Initialize
        /// <summary>
        /// Initialize
        /// </summary>
        /// <remarks>
        /// Creates new FilterNameSet and a FilterGroupNameSet and places these as objects in the ObjectSpace.
        /// </remarks>
        public abstract void Initialize();
        #endregion

        #region ActiveObjectSpace
        /// <summary>
        /// Property.
        /// </summary>
        /// <remarks>
        /// Get ObjectSpace.
        /// Get/Set ObjectSpace.
        /// </remarks>
        public IObjectSpace ActiveObjectSpace { get { return m_objectSpace; } set { m_objectSpace = value; } }

        /// <summary>
        /// Name of the RootModel
        /// </summary>
        public string Name { get { return m_name; } set { m_name = value; } }
        #endregion

        #region FilterGroupNameSetHolder
        /// <summary>
        /// FilterGroupNameSetHolder
        /// </summary>
        public IObjectHolder FilterGroupNameSetHolder { get { return m_nameSetHolder; } set { m_nameSetHolder = value; } }
        #endregion

        #region FilterNameSetHolder
        /// <summary>
        /// FilterNameSetHolder
        /// </summary>
        public IObjectHolder FilterNameSetHolder { get { return m_filterNameSetHolder; } set { m_filterNameSetHolder = value; } }
        #endregion

        #region FilterGroupNameSet
        /// <summary>
        /// Get FilterGroupNameSet
        /// </summary>
        /// <remarks>
        /// Get reference to the FilterGroupNameSet inside the ObjectHolder.
        /// </remarks>
        public FilterGroupNameSet FilterGroupNameSet { get { return m_nameSetHolder.ObjectReference as FilterGroupNameSet; } }
        #endregion

        #region FilterNameSet
        /// <summary>
        /// Get FilterNameSet
        /// </summary>
        /// <remarks>
        /// Get reference to the FilterNameSet inside the ObjectHolder.
        /// </remarks>
        public FilterNameSet FilterNameSet { get { return m_filterNameSetHolder.ObjectReference as FilterNameSet; } }
        #endregion

        private IObjectSpace m_objectSpace;
    } // FilterGroupModel
}
