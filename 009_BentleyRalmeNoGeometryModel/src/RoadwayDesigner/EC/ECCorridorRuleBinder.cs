/*
 * Registers the CorridorRule model object as an EC lightweight class, so generic EC code can read
 * and replace its related collections by relationship class name. The Class property builds the
 * definition once and attaches four static delegates. The list delegates map four forward
 * relationships onto CorridorRule's list properties, and the holder delegates serve single-object
 * relationships but match none. A relationship whose name is not listed, or that is followed
 * backward, yields null on read and is ignored on write.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.Civil;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Construction;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
    {
  #region ECCorridorRuleBinder
    /// <summary>
    /// Static-only binder: the private constructor stops instances from being created.
    /// </summary>
    public class ECCorridorRuleBinder
        {
        /// <summary>
        /// Cached class definition, which stays null until Class is first read.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// EC class name under which CorridorRule is registered.
        /// </summary>
        private const string CLASS_CorridorRule = "CorridorRule";
        private ECCorridorRuleBinder()
            {
            }

        public static ModelLightweightClass Class
            {
            // On first access, builds the class from ECBaseCorridorRuleBinder.Class and the
            // CorridorRule.Create factory, attaches the delegates and caches the result. Every
            // later read returns that same cached object.
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<CorridorRule>(CLASS_CorridorRule, ECBaseCorridorRuleBinder.Class, CorridorRule.Create);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Picks the backing list by relationship class name and direction. For example, a forward
        /// CorridorRule__CurveWidening relation returns CurveWideningList, while the same relation
        /// followed backward falls through and returns null.
        /// </summary>
        private static IList GetObjectList(Object instance, DirectedRelationship relation)
            {
            IList retVal = null;

            switch (relation.RelationshipClass.Name)
                {
                case "CorridorRule__KeyStation":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                       {
                       retVal = (instance as CorridorRule).KeyStationList;
                       }
                    break;

                case "CorridorRule__SecondaryAlignment":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                       {
                       retVal = (instance as CorridorRule).SecondaryAlignmentList;
                       }
                    break;

                case "CorridorRule__EndConditionExceptions":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                       {
                       retVal = (instance as CorridorRule).EndConditionExceptionsList;
                       }
                    break;

                case "CorridorRule__CurveWidening":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                       {
                       retVal = (instance as CorridorRule).CurveWideningList;
                       }
                    break;


                }

            return retVal;
            }

        /// <summary>
        /// Counterpart of GetObjectList: for the same four forward relationships, it assigns the
        /// supplied list to the matching CorridorRule property.
        /// </summary>
        private static void SetObjectList(Object instance, DirectedRelationship relation, IList list)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "CorridorRule__KeyStation":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                       {
                       (instance as CorridorRule).KeyStationList = list;
                       }
                    break;

                case "CorridorRule__SecondaryAlignment":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                       {
                       (instance as CorridorRule).SecondaryAlignmentList = list;
                       }
                    break;

                case "CorridorRule__EndConditionExceptions":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                       {
                       (instance as CorridorRule).EndConditionExceptionsList = list;
                       }
                    break;

                case "CorridorRule__CurveWidening":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                       {
                       (instance as CorridorRule).CurveWideningList = list;
                       }
                    break;


                }
            }

        /// <summary>
        /// The switch has no cases, so every call returns null whatever the instance or
        /// relationship. All four CorridorRule relationships are served by the list delegates
        /// instead.
        /// </summary>
        private static IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
            {
            IObjectHolder retVal = null;
            if (instance is CorridorRule)
                {
                switch (relation.RelationshipClass.Name)
                    {


                    }
                }
            return retVal;
            }

        /// <summary>
        /// This also matches no relationship, so the supplied holder is not stored anywhere.
        /// </summary>
        private static void SetObjectHolder(Object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            if (instance is CorridorRule)
                {
                switch (relation.RelationshipClass.Name)
                    {


                    }
                }
            }

        }

    #endregion
    }
