/*
 * Registers the Portal lightweight EC class, parented on ECHorizontalUntrimmedCurveBinder's class
 * and marked as a root graphic. It maps the Portal_ParmCellEntity relationship to the portal's
 * ParametricCellHolder. The relationship test goes through
 * ECRelationshipSchemaHelper.IsInstanceOfRelationship instead of the name comparison the other
 * binders use.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using Bentley.RalmeNo.Geometry.ParametricCell.EC;
using Bentley.RalmeNo.LinearGeometry.Entity.EC;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.Civil;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Walk;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{	
	public class ECPortalBinder
	{
        private static ModelLightweightClass m_class;
        private const string CLASS_Portal = "Portal";
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<Portal>(CLASS_Portal,
                                ECHorizontalUntrimmedCurveBinder.Class, new System.Func<Portal>(Portal.Create));
                    ECHelpers.SetClassIsRootGraphicAttribute(m_class);
                    // Registered through SetObjectHolderAndListDelegates, unlike the
                    // SetObjectHolderDelegates calls in the other binders.
                    m_class.SetObjectHolderAndListDelegates(new SetObjectHolderDelegate (SetObjectHolder), new GetObjectHolderDelegate (GetObjectHolder));
                }

                return m_class;
            }
        }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            // Non-Portal instances and any other relationship give null.
            Portal portal = instance as Portal;
            if (portal != null)
            {
                if (ECRelationshipSchemaHelper.IsInstanceOfRelationship(relation.RelationshipClass, Bentley.RalmeNo.Model.EC.Portal.ECRelationshipNames.Portal_ParmCellEntity))
                    return portal.ParametricCellHolder;
            }

            return null;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {		
            // Non-Portal instances and any other relationship leave everything unchanged.
            Portal portal = instance as Portal;
            if (portal != null)
            {
                if (ECRelationshipSchemaHelper.IsInstanceOfRelationship(relation.RelationshipClass, Bentley.RalmeNo.Model.EC.Portal.ECRelationshipNames.Portal_ParmCellEntity))
                    portal.ParametricCellHolder = holder;
            }
        }
	}
}
