/*
 * Registers the LinearPointCollectionEntity schema class under the base entity class and connects
 * two of its relationships. On the first read of Class, the class is created with
 * LinearPointCollectionEntity.Create as the factory. It then gets holder delegates for the single
 * linked linear entity and list delegates for its point list. The holder pair reacts to
 * LinearPointCollectionEntity__LinearEntity in either direction. The list pair reacts to
 * LinearPointCollectionEntity__LinearPointCollectionEntityPoints only in the forward direction.
 */
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.LinearGeometry.EC;
using System.Collections;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECLinearPointCollectionEntityBinder
        {
        #region STATIC

        private const string CLASS_LinearPointCollectionEntity = "LinearPointCollectionEntity"; // EC Binding

        /// <summary>
        /// Public constant for the points property name.
        /// </summary>
        public const string PROP_LinearPointCollectionEntity_LinearPointCollectionEntityPoints = "LinearPointCollectionEntityPoints";

        private static ModelLightweightClass m_class;

        /// <summary>
        /// Represents the schema class.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The holder and list delegates are installed once, together with the class, on
                // its first read.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<LinearPointCollectionEntity>(CLASS_LinearPointCollectionEntity, ECClassBinder<ECEntityBinder>.Class, LinearPointCollectionEntity.Create);

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);

                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                    }
                return m_class;
                }
            }
        /// <summary>
        /// Returns LinearEntityHolder for the one recognised name, whatever the direction, and null
        /// otherwise.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
            {
            IObjectHolder rslt = null;
            switch (relation.RelationshipClass.Name)
                {
                case "LinearPointCollectionEntity__LinearEntity":
                    return ((LinearPointCollectionEntity) instance).LinearEntityHolder;
                }
            return rslt;
            }

        /// <summary>
        /// Sets LinearEntityHolder for the same name; any other relationship is ignored.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "LinearPointCollectionEntity__LinearEntity":
                    ((LinearPointCollectionEntity) instance).LinearEntityHolder = holder;
                    break;
                }
            }
        /// <summary>
        /// For the points relationship in the forward direction, returns PointArrayList. The
        /// backward direction breaks out of the switch and returns null.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
            {
            IList rslt = null;
            switch (relation.RelationshipClass.Name)
                {
                case "LinearPointCollectionEntity__LinearPointCollectionEntityPoints":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                        return ((LinearPointCollectionEntity)instance).PointArrayList;
                        }
                    break;

                // Any other relationship name also yields null.
                default:
                    return rslt;
                }
            return rslt;
            }

        /// <summary>
        /// Assigns PointArrayList under the same name and forward-direction test as GetObjectList,
        /// and leaves the object unchanged otherwise.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "LinearPointCollectionEntity__LinearPointCollectionEntityPoints":
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        {
                        ((LinearPointCollectionEntity)instance).PointArrayList = list;
                        }
                    break;

                }
            }
        #endregion
        }
    }
