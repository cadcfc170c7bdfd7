/*
 * Builds and caches the lightweight EC class "PointEntity3d", derived from the 2d point entity
 * class, marks it as able to be native, and routes three relationships to fields of PointEntity3d
 * objects. The DTM rule relationship goes through the object-list delegates. The point-group and
 * active 2d-plan relationships go through the object-holder delegates. Each delegate selects its
 * field by relationship name and direction.
 */
using System;

using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

using Bentley.RalmeNo.Objects; 

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECPointEntity3dBinder
    {
        private const String CLASS_PointEntity3d = "PointEntity3d";

        private enum PropertyIndex
        {
            Elevation = 1,
        }

        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<PointEntity3d>(CLASS_PointEntity3d, ECPointEntity2dBinder.Class, PointEntity3d.Create);

                    ECHelpers.SetClassCanBeNative(m_class); 

                    m_class.SetObjectListDelegates (SetObjectList, GetObjectList);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);

                }

                return m_class;
            }
        }

        #region ECO Specific methods
        /// <summary>
        /// Read only for the backward direction; any other relationship or direction returns null.
        /// </summary>
        private static System.Collections.IList GetObjectList (Object instance, DirectedRelationship relation)
        {
            if (relation.RelationshipClass.Name == "DTMEntityByElementsRule__PointEntity")
            {
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                {
                    return (instance as PointEntity3d).DTMPropertiesLink;
                }
            }

            return null;
        }

        /// <summary>
        /// Stores the list whatever the direction, so a forward call also replaces
        /// DTMPropertiesLink.
        /// </summary>
        private static void SetObjectList (Object instance, DirectedRelationship relation, System.Collections.IList list)
        { 
            if (relation.RelationshipClass.Name == "DTMEntityByElementsRule__PointEntity")
            {
                (instance as PointEntity3d).DTMPropertiesLink = list;
            }
        }

        /// <summary>
        /// Both cases accept only the backward direction. A forward request breaks out of the
        /// switch and returns the null local, as does any unlisted relationship.
        /// </summary>
        private static IObjectHolder GetObjectHolder (Object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;
            
            switch (relation.RelationshipClass.Name)
            {
                case "PointGroup__PointEntities":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    {
                        return (instance as PointEntity3d).PointGroupHolder;
                    }
                    break;

                case "PointEntity2dInPlan__PointEntity3d_Active":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    {
                        return (instance as PointEntity3d).ParentActivePointEntity2dInPlanHolder;
                    }
                    break;
            }
            return holder;
        }
        /// <summary>
        /// Same name and direction rules as GetObjectHolder; calls that match neither case leave
        /// the object unchanged.
        /// </summary>
        private static void SetObjectHolder (Object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "PointGroup__PointEntities":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        (instance as PointEntity3d).PointGroupHolder = holder;
                    break;

                case "PointEntity2dInPlan__PointEntity3d_Active":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        (instance as PointEntity3d).ParentActivePointEntity2dInPlanHolder = holder;
                    break;
            }
        }
        #endregion   
    }
}
