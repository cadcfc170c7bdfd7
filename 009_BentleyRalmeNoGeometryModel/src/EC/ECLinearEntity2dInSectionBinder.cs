/*
 * Registers the lightweight EC class "LinearEntity2dinSection" for LinearEntity2dInSection
 * objects, derived from the 2d linear entity class obtained through ECClassBinder. The class is
 * built once, on the first access of Class, and adds no properties or relationship delegates of
 * its own beyond the creation delegate.
 */
using System;

using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Schema.XmlSerialization;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel.EC.Profiles;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECLinearEntity2dInSectionBinder
    {
        /// <summary>
        /// Schema name as looked up by the EC layer, written with a lower-case "in".
        /// </summary>
        private const String CLASS_LinearEntity2dInSection = "LinearEntity2dinSection";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<LinearEntity2dInSection>(CLASS_LinearEntity2dInSection, ECClassBinder<ECLinearEntity2dBinder>.Class,
                                                                                    LinearEntity2dInSection.Create);
                }
                return m_class;
            }
        }
    }
}
