using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.EC;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.EC;


    namespace Bentley.RalmeNo.GeometryModel.Rail.EC
    {
        /// <summary>
        /// Provides binding of API .NET objects to our EC instances. Each one references an EC instance in the WF-C# EC Schema file
        /// </summary>
        internal class ECCantRuleBinder
        {

            // The key for this class in our cached lookup tables is the name of the API class from the Lightweight Binder factory
            private static ModelLightweightClass m_class;

            /// <summary>
            /// Static ClassName  
            /// </summary>
            private const string CLASS_CantRule = "CantRule";

            /// <summary>
            /// Suppress default constructor for noninstantiability
            /// </summary>
            private ECCantRuleBinder() { }

            #region ECClass definition

            /// <summary>
            /// Create the lightweight class if needed and return it.
            /// </summary>
            public static ModelLightweightClass Class
            {
                get
                {
                    // The class is built lazily and cached in the static field. The base is the
                    // constrained-point-owner rule binder's class, so a CantRule exposes the
                    // properties and relationships defined there. No properties of its own are
                    // added here.
                    if (m_class == null)

                        m_class = ModelLightweightClass.Create<CantRule>(CLASS_CantRule, Bentley.RalmeNo.GeometryModel.EC.ECBaseConstrainedPointOwnerRuleBinder.Class, CantRule.Create);
                    // Every caller gets the same cached instance. Without the null check, each
                    // access would create a new lightweight class.
                    return m_class;
                }
            }
            #endregion

        }
    }
