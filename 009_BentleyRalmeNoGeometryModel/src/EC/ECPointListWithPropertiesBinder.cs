/*
 * Registers the PointListWithProperties lightweight EC class, parented on
 * ECPointFeaturizedEntityBinder's class. It gives the class a pair of delegates that expose the
 * entity's PointList as the list side of the PointListWithProperties__PointEntity2d relationship.
 * The class is built once and cached in m_class.
 */
using System;

using Bentley.RalmeNo.LinearGeometry.EC;
using Bentley.RalmeNo.Objects;

using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using System.Diagnostics.CodeAnalysis;

namespace Bentley.RalmeNo.GeometryModel.EC
{	
	public class ECPointListWithPropertiesBinder
	{		
        private const string CLASS_PointListWithProperties     = "PointListWithProperties";
        private static ModelLightweightClass m_class;
        
		public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<PointListWithProperties>(CLASS_PointListWithProperties,
                                ECPointFeaturizedEntityBinder.Class, new System.Func<PointListWithProperties>(PointListWithProperties.Create));

                    m_class.SetObjectListWithPropertiesDelegates(new SetObjectListWithPropertiesDelegate(SetObjectList), new GetObjectListWithPropertiesDelegate(GetObjectList));
                }

                return m_class;
            }
        }

        /// <summary>
        /// Returns null when the instance is not a PointListWithProperties or the relationship has
        /// any other name.
        /// </summary>
        private static IListWithProperties GetObjectList(object instance, DirectedRelationship relation)
        {
            IListWithProperties list = null;

            PointListWithProperties entity = instance as PointListWithProperties;
            if (entity != null)
            {
                if (((IECNamed)relation.RelationshipClass).Name == "PointListWithProperties__PointEntity2d")
                {
                    list = entity.PointList;
                }
            }

            return list;
        }

        private static void SetObjectList(object instance, DirectedRelationship relation, IListWithProperties list)
        {
            PointListWithProperties entity = instance as PointListWithProperties;
            if (entity != null)
            {
                if (((IECNamed)relation.RelationshipClass).Name == "PointListWithProperties__PointEntity2d")
                {
                    // The direct cast throws InvalidCastException if the supplied list is some
                    // other IListWithProperties implementation than ArrayListWithProperties.
                    entity.PointList = (ArrayListWithProperties) list;
                }
            }
        }        
	}
}
