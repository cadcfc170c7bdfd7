/*
 * Registers the ConicSlopeEntity lightweight EC class, parented on ECRoadwayDesignBaseBinder's
 * class. It maps the REL_ConicSlopeEntity__CreatingRuleEntity relationship to the entity's
 * CreatingRuleEntityHolder through get and set delegates. The relationship name compared here must
 * match the one SchemaFactory.AddRelationships uses when it adds that relationship, or the holder
 * is never reached.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.DomainModel;

using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.LinearGeometry.EC;
using Bentley.RalmeNo.LinearGeometry.Regression.EC;

using Bentley.RalmeNo.Objects;
using Bentley.Civil;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Walk;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{	
	public class ECConicSlopeBinder
	{
        private static ModelLightweightClass m_class;
        private const string CLASS_ConicSlopeEntity = "ConicSlopeEntity";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<ConicSlopeEntity>(CLASS_ConicSlopeEntity,
                                ECRoadwayDesignBaseBinder.Class, new System.Func<ConicSlopeEntity>(ConicSlopeEntity.Create));
                    // The holder delegates are attached once, while the class is first built.
                    m_class.SetObjectHolderDelegates(new SetObjectHolderDelegate(SetObjectHolder), new GetObjectHolderDelegate(GetObjectHolder));
                }

                return m_class;
            }
        }
         
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {            
            // Any other relationship returns null, and the setter below ignores it the same way.
            if (((IECNamed)relation.RelationshipClass).Name == "REL_ConicSlopeEntity__CreatingRuleEntity")
            {
                return ((ConicSlopeEntity)instance).CreatingRuleEntityHolder;
            }

            return null;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (((IECNamed)relation.RelationshipClass).Name == "REL_ConicSlopeEntity__CreatingRuleEntity")
            {
                ((ConicSlopeEntity)instance).CreatingRuleEntityHolder = holder;
            }
        }
	}
}
