using Bentley.RalmeNo.GraphicalFiltersModel;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.TMGraphicalFiltersModel
{
    /// <summary>
    /// Factory to create DTM Filter Groups
    /// </summary>
    public sealed class DTMFilterGroupFactory : INamedEntityFactory
    {
        private static DTMFilterGroupFactory s_instance;

        /// <summary>
        /// Constructor. Made private for the singleton
        /// </summary>
        private DTMFilterGroupFactory()
        {
        }

        /// <summary>
        /// Get the singleton instance.
        /// </summary>
        public static DTMFilterGroupFactory Instance
        {
            get
            {
                // Built on first access; every later call returns this same object.
                if (s_instance == null)
                {
                    s_instance = new DTMFilterGroupFactory();
                }
                return s_instance;
            }
        }

        /// <summary>
        /// Create an empty instance
        /// </summary>
        public DTMFilterGroup CreateEmpty()
        {
            return DTMFilterGroup.Create();
        }

        /// <summary>
        /// Create a new initialised instance
        /// </summary>
        public INamedEntity CreateEntity()
        {
            DTMFilterGroup e = DTMFilterGroup.Create();
            // Initialise runs before the group is returned, so CreateEntity never hands out an
            // uninitialised group, unlike CreateEmpty.
            e.Initialise();

            return e;
        }

        /// <summary>
        /// Explicit, so the null suffix can only be reached through INamedEntityFactory.
        /// </summary>
        string INamedEntityFactory.Suffix { get { return null; } }
    }
}
