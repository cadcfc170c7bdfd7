/*
 * Lazily creates and caches the abstract schema class for FilterGroupNameSet, with the
 * named-entity-set embedding class as its base. Unlike the model binder, it registers no holder
 * delegates.
 */
namespace Bentley.RalmeNo.GraphicalFiltersModel.EC
{
    using Bentley.RalmeNo.Model.EC;
    using Bentley.RalmeNo.Objects;
    
    /// <summary>
    /// /// EC Wrapper for FilterGroupNameSetBinder class
    /// </summary>
    public class ECFilterGroupNameSetBinder
    {
        /// <summary> 
        /// Get ModelLightweightClass object representing this DataSet
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // The class is built on first access, and later calls reuse the cached class.
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.CreateAbstract<FilterGroupNameSet>("FilterGroupNameSet", ECClassBinder<ECNamedEntitySetEmbeddingBinder>.Class);
                }
                
                return m_class;
            }
        }

        private static ModelLightweightClass m_class;
    }
}
