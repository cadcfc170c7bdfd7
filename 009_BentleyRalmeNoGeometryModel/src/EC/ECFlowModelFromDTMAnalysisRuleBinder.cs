/*
 * Describes FlowModelFromDTMAnalysisRule to the lightweight class system and routes property and
 * relationship access to the rule object. On first use the Class getter registers a localized
 * display label, five properties keyed by PropertyIndex, and object-list delegates for the
 * user-point relationship. Reads and writes go through shared static delegates for each value
 * type: a BoolEntry struct type and a double type. Each delegate switches on the property data to
 * pick the rule member. Relationship lists pass straight to and from the UserPoints member of the
 * rule.
 */
using System;
using Bentley.ECObjects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using System.Collections;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Formatting.Dgn;
using Bentley.RalmeNo.Geometry;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Interfaces;
using BE = Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// The lightweight binder for the ECclass FlowModelFromDTMAnalysisRule
    /// </summary>
    public class ECFlowModelFromDTMAnalysisRuleBinder
    {
        #region Private data
        private const string CLASS_FlowModelFromDTMRule = "FlowModelFromDTMRule";
        private const string PROP_UseEASlope = "UseEASlope";
        private const string PROP_FalseRidgeAngle = "FalseRidgeAngle";
        private const string PROP_FalseRidgeSlope = "FalseRidgeSlope";
        private const string PROP_MaximumFilmDepth = "MaximumFilmDepth";
        private const string PROP_MaximumSlope = "MaximumSlope";
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Each value is stored as a property's property data and compared as an int in the
        /// delegates. The values count from 0 in declaration order, so UseEASlope is 0 and
        /// MaximumSlope is 4.
        /// </summary>
        private enum PropertyIndex
        {
            UseEASlope,
            FalseRidgeAngle,
            FalseRidgeSlope,
            MaximumFilmDepth,
            MaximumSlope
        };

        private const string CLASS_FlowModelFromDTMAnalysisRule = "FlowModelFromDTMAnalysisRule";

        /// <summary>
        /// The constructor is private, so the binder is used only through its static Class
        /// property.
        /// </summary>
        private ECFlowModelFromDTMAnalysisRuleBinder()
        {
        }

        /// <summary>
        /// Provides the lightweight binder
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The label is looked up by the class name, so the schema name also serves as
                    // the localization key.
                    String displayLabel = StringLocalizer.Instance.GetLocalizedString(CLASS_FlowModelFromDTMAnalysisRule);

                    // The base is the enhanced-rule class and FlowModelFromDTMAnalysisRule.Create
                    // is the factory.
                    m_class = ModelLightweightClass.Create<FlowModelFromDTMAnalysisRule>(CLASS_FlowModelFromDTMAnalysisRule,
                        ECClassBinder<ECEnhancedRuleBinder>.Class, FlowModelFromDTMAnalysisRule.Create);
                    m_class.DisplayLabel = displayLabel;

                    // A single BoolEntry struct type is shared. Its delegates decide on each call
                    // which property they serve from the property data.
                    LightweightEntryStructType<BoolEntry>.ValueDelegate boolGet = new LightweightEntryStructType<BoolEntry>.ValueDelegate(GetBoolDelegate);
                    LightweightEntryStructType<BoolEntry>.SetDelegate boolSet = new LightweightEntryStructType<BoolEntry>.SetDelegate(SetBoolDelegate);
                    LightweightEntryStructType<BoolEntry> boolType = new LightweightEntryStructType<BoolEntry>(boolGet, boolSet);

                    LightweightProperty useE_Aslope = new LightweightProperty(PROP_UseEASlope, boolType, PropertyIndex.UseEASlope);
                    m_class.Add(useE_Aslope);

                    // A single double type serves the three double properties. GetDoubleDelegate
                    // and SetDoubleDelegate pick the member from the index.
                    LightweightDoubleType.ValueDelegate doubleGet = new LightweightDoubleType.ValueDelegate(GetDoubleDelegate);
                    LightweightDoubleType.SetDelegate doubleSet = new LightweightDoubleType.SetDelegate(SetDoubleDelegate);
                    LightweightDoubleType doubleType = new LightweightDoubleType(doubleGet, doubleSet);

                    LightweightProperty falseRidgeAngle = new LightweightProperty(PROP_FalseRidgeAngle, boolType, PropertyIndex.FalseRidgeAngle);
                    m_class.Add(falseRidgeAngle);
                    LightweightProperty falseRidgeSlope = new LightweightProperty(PROP_FalseRidgeSlope, doubleType, PropertyIndex.FalseRidgeSlope);
                    m_class.Add(falseRidgeSlope);
                    LightweightProperty maxFilmDepth = new LightweightProperty(PROP_MaximumFilmDepth, doubleType, PropertyIndex.MaximumFilmDepth);
                    m_class.Add(maxFilmDepth);
                    LightweightProperty maxSlope = new LightweightProperty(PROP_MaximumSlope, doubleType, PropertyIndex.MaximumSlope);
                    m_class.Add(maxSlope);

                    // The setter comes first and the getter second in this call. Both act only on
                    // FlowModelFromDTMRule__PointEntity.
                    m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
                }

                return m_class;


            }
        }

        /// <summary>
        /// Returns UserPoints for the forward direction of FlowModelFromDTMRule__PointEntity. Any
        /// other relationship, or the backward direction, gives null.
        /// </summary>
        private static IList GetObjectList(object instance, DirectedRelationship relation)
        {
            if ((relation.RelationshipClass.Name == "FlowModelFromDTMRule__PointEntity") &&
                (relation.RelatedDirection == RelatedInstanceDirection.Forward))
                return ((FlowModelFromDTMAnalysisRule)instance).UserPoints;
            return null;
        }

        /// <summary>
        /// Replaces UserPoints with the given list for the forward point-entity relationship. Other
        /// relationships and directions are ignored.
        /// </summary>
        private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
        {
            if ((relation.RelationshipClass.Name == "FlowModelFromDTMRule__PointEntity") &&
                (relation.RelatedDirection == RelatedInstanceDirection.Forward))
                ((FlowModelFromDTMAnalysisRule)instance).UserPoints = list;
        }
        #endregion

        /// <summary>
        /// For UseEASlope it hands back the BoolEntry held by the rule. Any other index yields a
        /// new BoolEntry(false).
        /// </summary>
        private static void GetBoolDelegate(out BoolEntry entry, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            FlowModelFromDTMAnalysisRule instance = instanceData as FlowModelFromDTMAnalysisRule;
            if ((int)propertyData == (int)PropertyIndex.UseEASlope)
                entry = instance.UseEASlope;
            else
                entry = new BoolEntry(false);
        }

        /// <summary>
        /// Copies only Value into the existing UseEASlope entry of the rule instead of replacing
        /// the entry. Other indices are ignored.
        /// </summary>
        private static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, BoolEntry value)
        {
            FlowModelFromDTMAnalysisRule instance = instanceData as FlowModelFromDTMAnalysisRule;
            if ((int)propertyData == (int)PropertyIndex.UseEASlope)
                instance.UseEASlope.Value = value.Value;
        }
        /// <summary>
        /// Reads Value from the matching double member. An index with no case, such as UseEASlope
        /// (0), returns 0.
        /// </summary>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            FlowModelFromDTMAnalysisRule instance = instanceData as FlowModelFromDTMAnalysisRule;
            switch ((int)propertyData)
            {
                case (int)PropertyIndex.FalseRidgeSlope:
                    return instance.FalseRidgeSlope.Value;
                case (int)PropertyIndex.MaximumFilmDepth:
                    return instance.MaximumFilmDepth.Value;
                case (int)PropertyIndex.MaximumSlope:
                    return instance.MaximumSlope.Value;
            }
            return 0;
        }

        /// <summary>
        /// Writes into Value of the matching member. An index with no case leaves the rule
        /// unchanged.
        /// </summary>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, double value)
        {
            FlowModelFromDTMAnalysisRule instance = instanceData as FlowModelFromDTMAnalysisRule;
            switch ((int)propertyData)
            {
                case (int)PropertyIndex.FalseRidgeSlope:
                    instance.FalseRidgeSlope.Value = value;
                    break;
                case (int)PropertyIndex.MaximumFilmDepth:
                    instance.MaximumFilmDepth.Value = value;
                    break;
                case (int)PropertyIndex.MaximumSlope:
                    instance.MaximumSlope.Value = value;
                    break;
            }
        }

    }
}
