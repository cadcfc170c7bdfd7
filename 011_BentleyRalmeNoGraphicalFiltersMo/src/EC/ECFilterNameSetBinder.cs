/*
 * Exposes FilterNameSet objects as an abstract lightweight EC class, tied to the class
 * ECClassBinder supplies for the named-entity set embedding binder. It adds no properties here,
 * and is built on first access and then cached.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;


namespace Bentley.RalmeNo.GraphicalFiltersModel.EC
    {
    public class ECFilterNameSetBinder
        {
        private static ModelLightweightClass      m_class;

        public  static ModelLightweightClass    Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.CreateAbstract<FilterNameSet>(
                                    "FilterNameSet", ECClassBinder<Model.EC.ECNamedEntitySetEmbeddingBinder>.Class);
                    }

                return m_class;
                }
            }
        
        }
    }
