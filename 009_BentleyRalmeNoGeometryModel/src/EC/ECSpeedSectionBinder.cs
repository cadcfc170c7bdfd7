/*
 * Describes SpeedSection to the lightweight class system: a string Description property that can
 * report null, two single-object relationships and one list relationship. The Class getter
 * registers all of these on first access. Each delegate casts the instance to SpeedSection and
 * routes by relationship class name and direction. The section is the backward end of
 * SpeedTable__SpeedSection, holding its parent table in ParentHolder. It is the forward end of
 * SpeedSection__StationPoint and SpeedSection__DesignSpeed. A request that matches none of these
 * gets null or is ignored.
 */
using System.Collections;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Formatting.Dgn;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECSpeedSectionBinder
    {
        private static ModelLightweightClass m_class;
        private const string CLASS_SpeedSection = "SpeedSection";
        private const string PROP_Description = "SpeedSection_Description";
        /// <summary>
        /// Description is 1. The value is stored as the property data and compared as an int in
        /// each string delegate.
        /// </summary>
        private enum PropertyIndex
        {
            Description = 1
        }

        /// <summary>
        /// The constructor is private, so the binder is reached only through its static Class
        /// property.
        /// </summary>
        private ECSpeedSectionBinder() { }
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<SpeedSection>(CLASS_SpeedSection, ECClassBinder<ECEntityBinder>.Class, SpeedSection.Create);
                    LightweightStringType valueType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    // The null delegate separates a Description that is null from one set to an
                    // empty string.
                    valueType.IsNullDelegate = PropertyNullDelegate;
                    LightweightProperty DescriptionProperty = new LightweightProperty(PROP_Description, valueType, PropertyIndex.Description);
                    m_class.Add(DescriptionProperty);
                    // The holder delegates cover the single-object ends. The list delegates cover
                    // SpeedSection__DesignSpeed.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Returns Description as stored, which may be null, for the Description index. Other
        /// indices give an empty string.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            SpeedSection xsSection = instanceData as SpeedSection;
            if ((int)propertyData == (int)PropertyIndex.Description)
                return xsSection.Description;
            else
                return string.Empty;
        }

        /// <summary>
        /// Assigns the value as given, including null or an empty string. Other indices are
        /// ignored.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            SpeedSection xsSection = instanceData as SpeedSection;
            if ((int)propertyData == (int)PropertyIndex.Description)
                xsSection.Description = value;
        }
        /// <summary>
        /// Answers yes only when the index is Description and Description is null. Every other case
        /// answers no.
        /// </summary>
        private static LWIsNullReturnValue PropertyNullDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            SpeedSection xsSection = instanceData as SpeedSection;
            bool valResult = false;
            if ((int)propertyData == (int)PropertyIndex.Description)
                valResult = xsSection.Description == null;
            return valResult ? LWIsNullReturnValue.yes : LWIsNullReturnValue.no;
        }

        /// <summary>
        /// For SpeedTable__SpeedSection the section is seen from the backward side, so only
        /// Backward returns ParentHolder. SpeedSection__StationPoint returns StationPointHolder
        /// only for Forward. A mismatched direction, another relationship, or an instance that is
        /// not a SpeedSection gives null.
        /// </summary>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            SpeedSection speedSection = instance as SpeedSection;
            if (speedSection != null)
            {
                string relName = relation.RelationshipClass.Name;
                if (relName == "SpeedTable__SpeedSection")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        return speedSection.ParentHolder;
                }
                else if (relName == "SpeedSection__StationPoint")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return speedSection.StationPointHolder;
                }

            }
            return null;
        }
        /// <summary>
        /// Mirrors GetObjectHolder: stores the holder into ParentHolder or StationPointHolder under
        /// the same name and direction checks. Anything else is ignored.
        /// </summary>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            SpeedSection speedSection = instance as SpeedSection;
            if (speedSection != null)
            {
                string relName = relation.RelationshipClass.Name;
                if (relName == "SpeedTable__SpeedSection")
                {
                    if (relation.RelatedDirection != RelatedInstanceDirection.Backward)
                        return;
                    speedSection.ParentHolder = holder; //  SpeedTable
                    return;
                }
                else if (relName == "SpeedSection__StationPoint")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        speedSection.StationPointHolder = holder;
                }
            }
        }

        /// <summary>
        /// Returns DesignSpeedList for the forward SpeedSection__DesignSpeed relationship. Anything
        /// else gives null.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            IList rslt = null;
            SpeedSection speedSection = instance as SpeedSection;
            if (speedSection != null)
            {
                string relName = relation.RelationshipClass.Name;
                if (relName == "SpeedSection__DesignSpeed")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        rslt = speedSection.DesignSpeedList;
                }
            }
            return rslt;
        }
        /// <summary>
        /// Replaces DesignSpeedList with the supplied list under the same check.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            SpeedSection speedSection = instance as SpeedSection;
            if (speedSection != null)
            {
                string relName = relation.RelationshipClass.Name;
                if (relName == "SpeedSection__DesignSpeed")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        speedSection.DesignSpeedList = list;
                }
            }
        }
    }
}
