using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GraphicalFiltersModel
{
    /// <summary>
    /// Named set of FilterGroups.
    /// </summary>
    public abstract class FilterGroupNameSet : NamedEntitySetEmbedding
    {
        #region Constructor - FilterGroupNameSet()
        /// <summary>
        /// Constructor
        /// </summary>
        protected FilterGroupNameSet()
        {}
        #endregion

        #region Add
        /// <summary>
        /// Add
        /// </summary>
        /// <remarks>
        /// The ParentModel TypeSetName can only hold objects that are of the defined type.
        /// </remarks>
        /// <param name="name">The name of the filter</param>
        public FilterGroup Add(string name)
        {
            // The factory decides the concrete FilterGroup type created; the cast gives null if
            // the base returns some other type.
            return base.Add(name, GetFilterGroupFactory()) as FilterGroup;
        }

        /// <summary>
        /// Add Override
        /// </summary>
        /// <remarks>
        /// which takes a FilterGroup as an argument.
        /// </remarks>
        /// <param name="name">the name of the FilterGroup</param>
        /// <param name="group">a FilterGroup instance</param>
        public FilterGroup Add(string name, FilterGroup group)
        {
            return base.Add(name, group) as FilterGroup;
        }

        /// <summary>
        /// Get Method
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public new FilterGroup Get(string name)
        {
            // Returns null when no entry has this name or the entry is not a FilterGroup; it hides
            // the base Get only for calls made through this type.
            return base.Get(name) as FilterGroup;
        }
        #endregion

        #region GetFilterGroupFactory
        /// <summary>
        /// GetFilterGroupFactory
        /// </summary>
        /// <remarks>
        /// Get FilterGroupFactory.
        /// </remarks>
        public abstract INamedEntityFactory GetFilterGroupFactory();
        #endregion
    }
}
