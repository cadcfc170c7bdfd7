/*
 * Internal string constants naming the EC classes and relationships of the graphical filters
 * model.
 */
namespace Bentley.RalmeNo.GraphicalFiltersModel.EC
{
    /// <summary>
    /// Name constants of EC classes for GraphicalFilters
    /// </summary>
    internal sealed class Constants
    {
        // EC class names
        internal const string CLASS_FilterGroupModel = "FilterGroupModel";
        internal const string CLASS_FilterGroupNameSet = "FilterGroupNameSet";
        internal const string CLASS_FilterNameSet = "FilterNameSet";
        internal const string CLASS_FilterGroup = "FilterGroup";
        internal const string CLASS_Filter = "Filter";

        // EC relationship names
        internal const string REL_FilterGroupModel__FilterGroupNameSet = "FilterGroupModel__FilterGroupNameSet";
        /// <summary>
        /// Relationship names join the source and target class names with a double underscore, e.g.
        /// FilterGroup and Filter give FilterGroup__Filter.
        /// </summary>
        internal const string REL_FilterGroupModel__FilterNameSet = "FilterGroupModel__FilterNameSet";
        internal const string REL_FilterGroup__Filter = "FilterGroup__Filter";

        /// <summary>
        /// Private, and the class is sealed, so it is never instantiated or subclassed.
        /// </summary>
        private Constants() { }
    } // Constants
} // GraphicalFilterModel
