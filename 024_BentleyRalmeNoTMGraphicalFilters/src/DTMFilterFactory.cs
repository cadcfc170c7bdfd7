using Bentley.RalmeNo.GraphicalFiltersModel;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.TMGraphicalFiltersModel
{
    /// <summary>
    /// Factory to create DTM Filters
    /// </summary>
    public sealed class DTMFilterFactory : INamedEntityFactory
    {
        private static DTMFilterFactory s_instance;

        /// <summary>
        /// Constructor. Made private for the singleton
        /// </summary>
        private DTMFilterFactory()
        {
        }

        /// <summary>
        /// Get the singleton instance.
        /// </summary>
        public static DTMFilterFactory Instance
        {
            get
            {
                // Built on first access; every later call returns this same object.
                if (s_instance == null)
                {
                    s_instance = new DTMFilterFactory();
                }
                return s_instance;
            }
        }

        /// <summary>
        /// Create an empty instance
        /// </summary>
        public DTMFilter CreateEmpty()
        {
            return DTMFilter.Create();
        }

        /// <summary>
        /// Create a new instance
        /// </summary>
        public INamedEntity CreateEntity()
        {
            // Unlike CreateEmpty, this filter starts with the name "New Filter" and the break-line
            // feature type.
            return new DTMFilter("New Filter", SurfaceFeatureType.BreakLine);
        }

        /// <summary>
        /// Explicit, so the null suffix can only be reached through INamedEntityFactory.
        /// </summary>
        string INamedEntityFactory.Suffix { get { return null; } }
    }
}
