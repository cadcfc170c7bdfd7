using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry.EC;
using Bentley.RalmeNo.GeometryModel.SightVisibility;


namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Class defining a ECSightVisibilitySectionNameSetBinder class for streaming ECPersistent object within Cif models.
    /// </summary>
    public class ECSightVisibilitySectionNameSetBinder
        {
        #region Fields

        /// <summary>
        /// Built lazily on first access to Class and then reused.
        /// </summary>
        private static ModelLightweightClass m_class;

        #region Names

        private const string CLASS_SightVisibilitySectionNameSet = "SightVisibilitySectionNameSet";

        #endregion

        #endregion

        #region Construction

        /// <summary>
        ///  Default constructor does nothing but make this class non-creatable.
        /// </summary>
        private ECSightVisibilitySectionNameSetBinder()
            // we don't want to construct this instance.
            {
            }


        #endregion

        #region Public

        /// <summary>
        /// Get the ECClass object for ECSightVisibilitySectionNameSetBinder.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // Adds no properties of its own; everything comes from the
                    // ECNamedEntitySetReferencingBinder base class, and the factory creates the
                    // set instances.
                    m_class = ModelLightweightClass.Create<SightVisibilitySectionNameSet>(CLASS_SightVisibilitySectionNameSet, ECNamedEntitySetReferencingBinder.Class, SightVisibilitySectionNameSet.Create);
                    }

                return m_class;
                }
            }
        #endregion
        }
    }
