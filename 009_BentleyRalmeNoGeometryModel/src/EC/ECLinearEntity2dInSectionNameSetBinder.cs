/*
 * Registers the lightweight EC class "LinearEntity2dNameSet" for LinearEntity2dNameSet objects as
 * a subclass of the feature name set class. It is created once, on the first access of Class, and
 * adds nothing beyond the creation delegate.
 */
using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Schema.XmlSerialization;

using Bentley.RalmeNo.Objects; 

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECLinearEntity2dInSectionNameSetBinder
    {
        /// <summary>
        /// This schema name differs from the binder's own name; schema lookups use this exact
        /// string.
        /// </summary>
        private const String CLASS_LinearEntity2dInSectionNameSet = "LinearEntity2dNameSet";

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<LinearEntity2dNameSet>(CLASS_LinearEntity2dInSectionNameSet, Model.EC.ECFeatureNameSetBinder.Class,
                                                                                  LinearEntity2dNameSet.Create);

                }

                return m_class;
            }
        }
    }
}
