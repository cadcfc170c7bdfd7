/*
 * Registers the TemplateDrop model object as an EC lightweight class, marked through
 * ECHelpers.SetClassIsGraphicAttribute, and exposes one boolean property and its related objects
 * to generic EC code. Class builds the definition once. It adds the TemplateEdited property, whose
 * index is handed back to the boolean delegates as property data, and wires the list and holder
 * delegates. The offset-rule collection is reached through the list delegates in the forward
 * direction only, while the template and civil object are single holders looked up without any
 * direction check.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Metadata;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.Civil;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Construction;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
    {
  #region ECTemplateDropBinder
    /// <summary>
    /// Static-only binder: the private constructor blocks instantiation.
    /// </summary>
    public class ECTemplateDropBinder
        {
        private static ModelLightweightClass m_class;

        private const string CLASS_TemplateDrop = "TemplateDrop";
        /// <summary>
        /// EC property name bound to TemplateDrop.TemplateEdited.
        /// </summary>
        private const string PROP_TemplateDrop_TemplateEdited = "TemplateDrop_TemplateEdited";
        private ECTemplateDropBinder()
            {
            }

        public static ModelLightweightClass Class
            {
            // On first read, builds the class from ECCorridorDropBinder.Class and the
            // TemplateDrop.Create factory, adds the property and delegates, and caches the result.
            // Later reads return the cached class.
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<TemplateDrop>(CLASS_TemplateDrop, ECCorridorDropBinder.Class, TemplateDrop.Create);
                    ECHelpers.SetClassIsGraphicAttribute(m_class);

                    var promv1 = new LightweightBooleanType(GetBoolDelegate, SetBoolDelegate);
                    // PropertyIndex.TemplateEdited is stored as this property's data, and the
                    // boolean delegates cast it back to choose the field. The enum value and this
                    // registration therefore have to stay in step.
                    m_class.Add(new LightweightProperty(PROP_TemplateDrop_TemplateEdited, promv1, PropertyIndex.TemplateEdited));

                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Only the forward TemplateDrop__LinElemToLinElemVariableOffsetRule relation yields a
        /// list, namely OffsetRulesList.
        /// </summary>
        private static IList GetObjectList(Object instance, DirectedRelationship relation)
            {
            IList retVal = null;

            switch (relation.RelationshipClass.Name)
                {
                case "TemplateDrop__LinElemToLinElemVariableOffsetRule":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                       {
                       retVal = (instance as TemplateDrop).OffsetRulesList;
                       }
                    break;


                }

            return retVal;
            }

        /// <summary>
        /// Assigns the given list to OffsetRulesList for the same forward relation and ignores
        /// every other case.
        /// </summary>
        private static void SetObjectList(Object instance, DirectedRelationship relation, IList list)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "TemplateDrop__LinElemToLinElemVariableOffsetRule":
                    if (RelatedInstanceDirection.Forward == relation.RelatedDirection)
                       {
                       (instance as TemplateDrop).OffsetRulesList = list;
                       }
                    break;


                }
            }

        /// <summary>
        /// Unlike the list delegates, this checks no direction. The direct cast throws
        /// InvalidCastException if instance is not a TemplateDrop, and unknown relationship names
        /// return null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(Object instance, DirectedRelationship relation)
            {
            IObjectHolder retVal = null;
            switch (relation.RelationshipClass.Name)
                {
                case "TemplateDrop__Template":
                    return ((TemplateDrop)instance).TemplateHolder;
                case "TemplateDrop__CivilObject":
                    return ((TemplateDrop)instance).CivilObjectHolder;
                }
            return retVal;
            }

        /// <summary>
        /// Stores the holder into TemplateHolder or CivilObjectHolder by relationship name. Any
        /// other name leaves the instance unchanged.
        /// </summary>
        private static void SetObjectHolder(Object instance, DirectedRelationship relation, IObjectHolder holder)
            {
            switch (relation.RelationshipClass.Name)
                {
                case "TemplateDrop__Template":
                    ((TemplateDrop)instance).TemplateHolder = holder;
                    break;

                case "TemplateDrop__CivilObject":
                    ((TemplateDrop)instance).CivilObjectHolder = holder;
                    break;
                }
            }

        /// <summary>
        /// Values identify properties to the boolean delegates through the property data set in
        /// Class.
        /// </summary>
        private enum PropertyIndex
            {
            TemplateEdited = 0,

            }

        /// <summary>
        /// Reads TemplateEdited when propertyData is PropertyIndex.TemplateEdited and returns false
        /// for any other index.
        /// </summary>
        private static Boolean GetBoolDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            bool retVal = false;
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.TemplateEdited:
                     retVal = (instanceData as TemplateDrop).TemplateEdited;
                    break;


                }

            return retVal;
            }

        /// <summary>
        /// Writes value into TemplateEdited for the matching index and does nothing for any other
        /// index.
        /// </summary>
        private static void SetBoolDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Boolean value)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.TemplateEdited:
                     (instanceData as TemplateDrop).TemplateEdited = value;
                     break;


                }
            }

        }
    #endregion
    }
