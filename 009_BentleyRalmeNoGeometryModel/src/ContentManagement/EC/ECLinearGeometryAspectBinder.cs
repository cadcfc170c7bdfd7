/*
 * Lazily builds the lightweight model class for the LinearGeometryAspect EC class, derived from
 * the geometric aspect class, with LinearGeometryAspect.Create as its factory. It then registers a
 * getter and a setter for the holders of related objects. Both dispatch on the relationship class
 * name and act only in the forward direction. They map three relationship names to the plan arc,
 * plan spiral and profile intersection template holders on the instance.
 */
using System;

using Bentley.RalmeNo.Objects;
using Bentley.Exceptions;

using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement.EC
{
    public class ECLinearGeometryAspectBinder
    {
        #region Class
        private static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
        {
            get
            {
                // The delegates are set in the same step that creates the class, so every caller
                // of Class gets a class that can already resolve holders.
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create(CLASS_LinearGeometryAspect, ECClassBinder<ECGeometricGeometryAspectBinder>.Class, LinearGeometryAspect.Create);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }
        #endregion
        public const string CLASS_LinearGeometryAspect = "LinearGeometryAspect";
		#region ObjectHolder
		/// <summary>
		/// Any name not listed, or a backward direction, falls through and returns null. The cast
		/// runs only for matched names, so for those the instance must be a LinearGeometryAspect.
		/// </summary>
		private static IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
		{
			IObjectHolder objectHolder = 
				null;
			// Names are matched exactly and case-sensitively, so a renamed relationship class
			// silently stops resolving.
			switch (relation.RelationshipClass.Name)
			{
				case "LinearGeometryAspect__PlanArcElementTemplate":
				{
					if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
					{
						return ((LinearGeometryAspect)instance).PlanArcElementTemplateHolder;
					}
					break;
				}
				case "LinearGeometryAspect__PlanSpiralElementTemplate":
				{
					if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
					{
						return ((LinearGeometryAspect)instance).PlanSpiralElementTemplateHolder;
					}
					break;
				}
				case "LinearGeometryAspect__ProfileIntersectionElementTemplate":
				{
					if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
					{
						return ((LinearGeometryAspect)instance).ProfileIntersectionElementTemplateHolder;
					}
					break;
				}
			}
			return 
				objectHolder;
		}
		/// <summary>
		/// Mirrors the mapping in GetObjectHolder, so both switches must list the same names. An
		/// unmatched name or direction leaves the instance unchanged.
		/// </summary>
		private static void SetObjectHolder(Object instance, DirectedRelationship relation, IObjectHolder holder)
		{
			switch (relation.RelationshipClass.Name)
			{
				case "LinearGeometryAspect__PlanArcElementTemplate":
				{
					if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
					{
						((LinearGeometryAspect)instance).PlanArcElementTemplateHolder = holder;
						return;
					}
					break;
				}
				case "LinearGeometryAspect__PlanSpiralElementTemplate":
				{
					if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
					{
						((LinearGeometryAspect)instance).PlanSpiralElementTemplateHolder = holder;
						return;
					}
					break;
				}
				case "LinearGeometryAspect__ProfileIntersectionElementTemplate":
				{
					if (relation.RelatedDirection == Bentley.ECObjects.Schema.RelatedInstanceDirection.Forward)
					{
						((LinearGeometryAspect)instance).ProfileIntersectionElementTemplateHolder = holder;
						return;
					}
					break;
				}
			}
		}
		#endregion ObjectHolder
    }

}
