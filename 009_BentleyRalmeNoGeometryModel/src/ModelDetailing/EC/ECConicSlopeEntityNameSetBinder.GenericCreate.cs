/*
 * Registers the ConicSlopeEntityNameSet lightweight EC class on first access, with no properties
 * or delegates of its own. It is parented on the class from
 * ECClassBinder<ECNamedEntitySetReferencingBinder>. SchemaFactory embeds it under
 * ModelDetailingModel through the ModelDetailingModel__ConicSlopeEntityNameSet relationship.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
    public class ECConicSlopeEntityNameSetBinder
    {
        private static ModelLightweightClass m_class;
        private const string CLASS_ConicSlopeEntityNameSet = "ConicSlopeEntityNameSet";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<ConicSlopeEntityNameSet>(CLASS_ConicSlopeEntityNameSet,
                                ECClassBinder<ECNamedEntitySetReferencingBinder>.Class, new System.Func<ConicSlopeEntityNameSet>(ConicSlopeEntityNameSet.Create));
                }

                return m_class;
            }
        }
    }
}
