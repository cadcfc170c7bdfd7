/*
 * Registers the RuledSurfaceEntity schema class under the mesh surface entity class and connects
 * the two point collections that bound the ruled surface. On the first read of Class, the class is
 * created with RuledSurfaceEntity.Create as the factory, and the holder delegates are installed.
 * Those delegates map the From and To relationships to the FromPointCollectionEntityHolder and
 * ToPointCollectionEntityHolder properties, whichever direction is requested.
 */
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects.Schema;
using System;
using Bentley.RalmeNo.LinearGeometry.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    internal class ECRuledSurfaceEntityBinder
        {
        #region STATIC

        private const string CLASS_RuledSurfaceEntity = "RuledSurfaceEntity"; // EC Binding

        private static ModelLightweightClass m_class;

        /// <summary>
        /// Represents the schema class.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                // The class and its holder delegates are set up once, on the first read.
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<RuledSurfaceEntity>(CLASS_RuledSurfaceEntity, ECMeshSurfaceEntityBinder.Class, RuledSurfaceEntity.Create);

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// RuledSurface__FromLinearPointCollectionEntity selects the From holder and
        /// RuledSurface__ToLinearPointCollectionEntity selects the To holder; any other name gives
        /// null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
            {
            IObjectHolder rslt = null;
            switch (relation.RelationshipClass.Name)
                {
                case "RuledSurface__FromLinearPointCollectionEntity":
                    return ((RuledSurfaceEntity)instance).FromPointCollectionEntityHolder;

                case "RuledSurface__ToLinearPointCollectionEntity":
                    return ((RuledSurfaceEntity)instance).ToPointCollectionEntityHolder;

                default:
                    return rslt;
                }
            }

        /// <summary>
        /// Assigns the holder for the From or To relationship and ignores every other name.
        /// </summary>
        private static void SetObjectHolder(Object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "RuledSurface__FromLinearPointCollectionEntity":
                    ((RuledSurfaceEntity)instance).FromPointCollectionEntityHolder = holder;
                    break;

                case "RuledSurface__ToLinearPointCollectionEntity":
                    ((RuledSurfaceEntity)instance).ToPointCollectionEntityHolder = holder;
                    break;
                }
            }
        #endregion
        }
    }
