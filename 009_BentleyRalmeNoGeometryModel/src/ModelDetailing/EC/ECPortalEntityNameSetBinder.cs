/*
 * Registers the PortalEntityNameSet lightweight EC class on first access, with no properties of
 * its own. It is parented on the class from ECClassBinder<ECNamedEntitySetReferencingBinder>.
 * SchemaFactory embeds it under ModelDetailingModel through
 * ModelDetailingModel__PortalEntityNameSet.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{	
	public class ECPortalEntityNameSetBinder
	{
        private static ModelLightweightClass m_class;
        private const string CLASS_PortalEntityNameSet = "PortalEntityNameSet";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<PortalEntityNameSet>(CLASS_PortalEntityNameSet,
                                ECClassBinder<ECNamedEntitySetReferencingBinder>.Class, new System.Func<PortalEntityNameSet>(PortalEntityNameSet.Create));
                }

                return m_class;
            }
        }
	}
}
