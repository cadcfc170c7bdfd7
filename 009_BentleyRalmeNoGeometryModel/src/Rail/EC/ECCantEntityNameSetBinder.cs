using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.EC;
using Bentley.RalmeNo.Model.EC;

namespace Bentley.RalmeNo.GeometryModel.Rail.EC
{
    /// <summary>
    /// Provides binding of API .NET objects to our EC instances. Each one references an EC instance in the WF-C# EC Schema file. The instance is brought into memory as an EC on-demand. 
    /// </summary>
    public class ECCantEntityNameSetBinder
    {
        //The key for this class in our cached lookup tables is the name of the API class from the Lightweight Binder factory
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Static ClassName  
        /// </summary>
        private const string CLASS_CantEntityNameSet = "CantEntityNameSet";

        /// <summary>
        /// Suppress default constructor for noninstantiability
        /// </summary>
        private ECCantEntityNameSetBinder() { }

        #region ECClass definition

        /// <summary>
        /// Create the lightweight class if needed and return it.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // The class is built only once, on first access, and cached in the static field.
                // Later calls return the same object. Nothing here locks, so two threads that both
                // see null could each build a class.
                if (m_class == null)
                {

                    // The base class passed here is the named-entity-set referencing binder's
                    // class, so this class inherits that class's properties and relationships.
                    // CantEntityNameSet.Create is the factory used to build new instances on
                    // demand.
                    m_class = ModelLightweightClass.Create<CantEntityNameSet>(CLASS_CantEntityNameSet, ECClassBinder<ECNamedEntitySetReferencingBinder>.Class, CantEntityNameSet.Create);

                }
                return m_class;
            }
        }
        #endregion
    }
}
