/*
 * Registers the PortalRule lightweight EC class on first access, parented on the class from
 * ECClassBinder<ECEnhancedRuleBinder> and created through PortalRule.Create. The Class getter adds
 * no properties or delegates. SchemaFactory makes the class the target of the
 * PortalEntity__PortalRule relationship.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.DomainModel;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.Civil;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Walk;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{	
	public class ECPortalRuleBinder
	{
        private const string PROP_PortalRule_ParametricCellName = "PROP_PortalRule_ParametricCellName";
        private enum PropertyIndex
        {
            ParametricCellName,
        }

        private static ModelLightweightClass m_class;
        private const string CLASS_PortalRule = "PortalRule";
        public static ModelLightweightClass Class
        {
            get
            {
                // Later reads return the same cached object without rebuilding it.
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<PortalRule>(CLASS_PortalRule,
                              ECClassBinder<ECEnhancedRuleBinder>.Class, new System.Func<PortalRule>(PortalRule.Create));
                }

                return m_class;
            }
        }
	}
}
