using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GraphicalFiltersModel
{
    /// <summary>
    /// Named set of Filters.
    /// </summary>
    public abstract class FilterNameSet : NamedEntitySetEmbedding
    {
        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        protected FilterNameSet()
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
        public Filter Add(string name)
        {
            // The filter factory supplied by the subclass decides the concrete Filter type; the
            // cast gives null for any other type.
            return base.Add(name, GetFilterFactory()) as Filter;
        }

        /// <summary>
        /// Add Override
        /// </summary>
        /// <remarks>
        /// which takes a Filter as an argument.
        /// </remarks>
        /// <param name="name">the name of the Filter</param>
        /// <param name="filter">a Filter instance</param>
        public Filter Add(string name, Filter filter)
        {
            return base.Add(name, filter) as Filter;
        }

        /// <summary>
        /// Get Method
        /// </summary>
        public new Filter Get(string name)
        {
            // Returns null both for a missing name and for an entry that is not a Filter.
            return base.Get(name) as Filter;
        }
        #endregion

        #region GetFilterFactory
        /// <summary>
        /// GetFilterFactory
        /// </summary>
        /// <remarks>
        /// Get FilterFactory.
        /// </remarks>
        public abstract INamedEntityFactory GetFilterFactory();
        #endregion
    }
}
