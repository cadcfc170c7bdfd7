/*
 * Builds, on first request, the lightweight EC class description that maps the EC class
 * "SuperElevationNamedEntityRule" onto SuperElevationNamedEntityRule objects, and caches it in a
 * static field. Its two option properties share one option type whose get and set delegates switch
 * on the PropertyIndex registered with each property. Relationship delegates then expose the
 * rule's transition list and the holder of its owning super elevation. Each delegate acts only on
 * the exact relationship name and direction it checks and does nothing for any other.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
{
    #region ECSuperElevationNamedEntityRuleBinder

    internal class ECSuperElevationNamedEntityRuleBinder
    {
        /// <summary>
        /// Stays null until the first read of Class. After that it holds the single built
        /// description that every later read returns.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        private const string CLASS_SuperElevationEntityRule = "SuperElevationNamedEntityRule";

        private const string PROP_SuperElevationNamedEntity_SideOfCenterline = "SuperElevationNamedEntity_SideOfCenterline";
        private const string PROP_SuperElevationNamedEntity_SuperType = "SuperElevationNamedEntity_SuperType";

        private ECSuperElevationNamedEntityRuleBinder()
        {
        }

        public static Objects.ModelLightweightClass Class
        {
            get
            {
                // The class is built only once. The static field keeps it, so properties and
                // delegates are not added a second time on later reads.
                if (m_class == null)
                {
                    // Inherits from the constrained point owner rule class, so the base properties
                    // come from that binder. SuperElevationNamedEntityRule.Create is handed over
                    // as the factory for new instances.
                    m_class = Objects.ModelLightweightClass.Create<SuperElevationNamedEntityRule>(CLASS_SuperElevationEntityRule, Bentley.RalmeNo.GeometryModel.EC.ECBaseConstrainedPointOwnerRuleBinder.Class, SuperElevationNamedEntityRule.Create);

                    // One option type serves both properties. The PropertyIndex given as the third
                    // argument below is what tells the delegates which property is meant.
                    Objects.LightweightOptionType optionType = new Objects.LightweightOptionType(GetOptionDelegate, SetOptionDelegate);

                    m_class.Add(new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_SuperElevationNamedEntity_SuperType, optionType, PropertyIndex.SuperType));
                    m_class.Add(new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_SuperElevationNamedEntity_SideOfCenterline, optionType, PropertyIndex.SideOfCenterline));
                    // Holder delegates cover the single-valued end of a relationship. The list
                    // delegates on the next line cover the multi-valued end.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                }
                
                return m_class;
            }
        }

        private static void GetOptionDelegate(out Objects.OptionEntryHandle optionEntryHandle, Object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue)
        {
            // Assumes propertyData carries the PropertyIndex value given when the property was
            // added. It is unboxed to int and then cast to the enum.
            PropertyIndex idx = (PropertyIndex)((int)propertyData);
            switch (idx)
            {
                case PropertyIndex.SideOfCenterline:
                    {
                        // instanceData must be a SuperElevationNamedEntityRule. The getter returns
                        // the handle of the entry the rule already holds rather than copying it.
                        RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.Geometry.Side> e = ((instanceData as SuperElevationNamedEntityRule).SideOfCenterlineEntry);
                        optionEntryHandle = e.OptionEntryHandle;
                    }
                    break;
                case PropertyIndex.SuperType:
                    {
                        RalmeNo.Objects.OptionEntry<SuperElevationType> e = ((instanceData as SuperElevationNamedEntityRule).SuperType);
                        optionEntryHandle = e.OptionEntryHandle;
                    }
                    break;
                default:
                    // An out parameter must be assigned on every path. An unknown index therefore
                    // reports a null handle.
                    optionEntryHandle = null;
                    break;
            }
        }
        private static void SetOptionDelegate(Object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propValue, Objects.OptionEntryHandle value)
        {
            PropertyIndex idx = (PropertyIndex)((int)propertyData);
            switch (idx)
            {
                // Each set wraps the incoming handle in a new OptionEntry and replaces the rule's
                // previous entry. An unknown index changes nothing.
                case PropertyIndex.SideOfCenterline:
                    (instanceData as SuperElevationNamedEntityRule).SideOfCenterlineEntry = new Bentley.RalmeNo.Objects.OptionEntry<Bentley.RalmeNo.Geometry.Side>(value);
                    break;
                case PropertyIndex.SuperType:
                    (instanceData as SuperElevationNamedEntityRule).SuperType = new Bentley.RalmeNo.Objects.OptionEntry<SuperElevationType>(value);
                    break;
                default:
                    break;
            }
        }

        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            IList list = null;

            SuperElevationNamedEntityRule cpnerule = instance as SuperElevationNamedEntityRule;

            // Only the forward direction of SuperElevationRule__SuperElevationTransition has a
            // list on this side. Any other relationship, or a non-rule instance, returns null.
            if (cpnerule != null && relation.RelationshipClass.Name == "SuperElevationRule__SuperElevationTransition" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
            {
                list = cpnerule.SuperElevationTransitionEntityList;
            }
            return list;
        }
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            SuperElevationNamedEntityRule cpnerule = instance as SuperElevationNamedEntityRule;

            // A relationship that does not match is ignored without error, so the rule's list
            // stays as it was.
            if (cpnerule != null && relation.RelationshipClass.Name == "SuperElevationRule__SuperElevationTransition" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
            {
                cpnerule.SuperElevationTransitionEntityList = list;
            }
        }

        private static Objects.IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            SuperElevationNamedEntityRule cnsPoint = instance as SuperElevationNamedEntityRule;

            // The reverse direction of SuperElevation__SuperElevationRule leads from the rule back
            // to its owning super elevation. Its single holder is stored on the rule.
            if (cnsPoint != null &&
                relation.RelationshipClass.Name == "SuperElevation__SuperElevationRule" &&
                relation.RelatedDirection == RelatedInstanceDirection.Reverse)
            {
                return cnsPoint.TargetSuperElevationHolder;
            }

            return null;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, Objects.IObjectHolder holder)
        {
            SuperElevationNamedEntityRule cnsPoint = instance as SuperElevationNamedEntityRule;

            if (cnsPoint != null &&
                relation.RelationshipClass.Name == "SuperElevation__SuperElevationRule" &&
                relation.RelatedDirection == RelatedInstanceDirection.Reverse)
            {
                cnsPoint.TargetSuperElevationHolder = holder;
            }
        }

        /// <summary>
        /// The values 0 and 1 are what travel as propertyData into the option delegates.
        /// </summary>
        private enum PropertyIndex
        {
            SideOfCenterline,
            SuperType,
        }
    }
    #endregion
}
