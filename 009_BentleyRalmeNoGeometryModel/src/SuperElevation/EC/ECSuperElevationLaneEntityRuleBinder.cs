/*
 * Builds, on first use, the lightweight EC class for SuperElevationLaneEntityRule objects on top
 * of the class from ECEnhancedRuleBinder, and exposes three rule members as EC properties: the
 * lane color index, the section name and the display-in-view flag. Each property is registered
 * with a PropertyIndex tag. The get/set delegates cast propertyData back to PropertyIndex, so that
 * tag picks which member of the rule they read or write. The color index is held unsigned on the
 * rule but shown as a signed int, with uint.MaxValue and -1 standing for each other. The object
 * holder delegates store the rule's link to its lane entity.
 */
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation.EC
{
    internal class ECSuperElevationLaneEntityRuleBinder
    {
        /// <summary>
        /// Tags handed to each LightweightProperty at registration and switched on in the
        /// delegates. The values only need to be distinct; the switches never use their order.
        /// </summary>
        enum PropertyIndex
        {
            LaneColorIndex = 1,
            SectionName = 2,
            DisplayInView = 3
        }

        /// <summary>
        /// Null until Class is first read, then reused for every later read.
        /// </summary>
        static ModelLightweightClass m_class = null;

        const string CLASS_SuperElevationLaneEntityRule = "SuperElevationLaneEntityRule";
        const string PROP_LaneEntityColorIndex = "LaneEntityColorIndex";
        const string PROP_LaneEntitySectionName = "LaneEntitySectionName";
        const string PROP_LaneEntityDisplayInView = "LaneEntityDisplayInView";

        /// <summary>
        /// Private so the binder is used only through its static members.
        /// </summary>
        private ECSuperElevationLaneEntityRuleBinder ()
        {
        }

        public static LightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // The second argument is the class from ECEnhancedRuleBinder, which this class
                    // is built on. The third is the factory used to make
                    // SuperElevationLaneEntityRule instances.
                    m_class = ModelLightweightClass.Create<SuperElevationLaneEntityRule> (CLASS_SuperElevationLaneEntityRule,
                                                ECClassBinder<RalmeNo.Model.EC.ECEnhancedRuleBinder>.Class, SuperElevationLaneEntityRule.Create);

                    LightweightInt32Type intType1 = new LightweightInt32Type (GetIntDelegate, SetIntDelegate);
                    // The int tag passed here comes back as propertyData in GetIntDelegate and
                    // SetIntDelegate.
                    LightweightProperty intProp1 = new LightweightProperty (PROP_LaneEntityColorIndex, intType1, (int)PropertyIndex.LaneColorIndex);
                    m_class.Add (intProp1);

                    LightweightBooleanType boolType1 = new LightweightBooleanType (GetBooleanDelegate, SetBooleanDelegate);
                    LightweightProperty boolProp1 = new LightweightProperty (PROP_LaneEntityDisplayInView, boolType1, (int)PropertyIndex.DisplayInView);
                    m_class.Add (boolProp1);

                    LightweightStringType strType1 = new LightweightStringType (GetStringDelegate, SetStringDelegate);
                    LightweightProperty strProp1 = new LightweightProperty (PROP_LaneEntitySectionName, strType1, (int)PropertyIndex.SectionName);
                    m_class.Add (strProp1);

                    // The setter goes first and the getter second, which is the reverse of the
                    // order of the method pair below.
                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Maps the unsigned LaneColorIndex to an int. uint.MaxValue reads as -1, and other values
        /// go through Convert.ToInt32, so 5 reads as 5. A value above int.MaxValue but below
        /// uint.MaxValue makes Convert.ToInt32 throw OverflowException. Any other tag returns 0.
        /// </summary>
        static private int GetIntDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.LaneColorIndex:
                    {
                        if (uint.MaxValue == (instanceData as SuperElevationLaneEntityRule).LaneColorIndex)
                        {
                            return -1;
                        }
                        return Convert.ToInt32((instanceData as SuperElevationLaneEntityRule).LaneColorIndex);
                    }
            }
            return 0;
        }

        /// <summary>
        /// This inverts the getter's mapping. Every negative value, such as -1 or -7, stores
        /// uint.MaxValue, so -7 reads back as -1. Zero and positive values are stored as the same
        /// number. Tags other than LaneColorIndex change nothing.
        /// </summary>
        static private void SetIntDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.LaneColorIndex:
                    {
                        if (0 > value)
                        {
                            (instanceData as SuperElevationLaneEntityRule).LaneColorIndex = uint.MaxValue;
                            return;
                        }
                        (instanceData as SuperElevationLaneEntityRule).LaneColorIndex = Convert.ToUInt32 (value);
                    }
                    break;
            }
        }

        /// <summary>
        /// Only the DisplayInView tag writes to the rule. Any other tag is ignored.
        /// </summary>
        static private void SetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.DisplayInView:
                    {
                        (instanceData as SuperElevationLaneEntityRule).DisplayInView = value;
                    }
                    break;
            }
        }

        /// <summary>
        /// Returns false for any tag other than DisplayInView.
        /// </summary>
        static private bool GetBooleanDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.DisplayInView:
                    {
                        return (instanceData as SuperElevationLaneEntityRule).DisplayInView;
                    }
            }
            return false;
        }

        /// <summary>
        /// Returns SectionName exactly as stored on the rule. Any other tag yields an empty string.
        /// </summary>
        static private string GetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.SectionName:
                    {
                        return (instanceData as SuperElevationLaneEntityRule).SectionName;
                    }
            }
            return "";
        }

        /// <summary>
        /// Stores the value as given, with no trimming or null check.
        /// </summary>
        static private void SetStringDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.SectionName:
                    {
                        (instanceData as SuperElevationLaneEntityRule).SectionName = value;
                    }
                    break;
            }
        }

        /// <summary>
        /// Returns the rule's lane-entity holder only when three things hold: the instance is a
        /// SuperElevationLaneEntityRule, the relationship class name matches exactly, and the
        /// direction is Backward. Any other case returns null.
        /// </summary>
        static IObjectHolder GetObjectHolder (object instance, DirectedRelationship relation)
        {
            SuperElevationLaneEntityRule targetObj = instance as SuperElevationLaneEntityRule;
            if (null != targetObj)
            {
                if (relation.RelationshipClass.Name == "SuperElevationLaneEntity__SuperElevationLaneEntityRule")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        return targetObj.TargetSuperElevationLaneEntityHolder;
                }
            }
            return null;
        }

        /// <summary>
        /// Mirrors GetObjectHolder, using the same name and direction test. A holder offered for
        /// any other relationship or direction is dropped without effect.
        /// </summary>
        static void SetObjectHolder (object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            SuperElevationLaneEntityRule targetObj = instance as SuperElevationLaneEntityRule;
            if (null != targetObj)
            {
                if (relation.RelationshipClass.Name == "SuperElevationLaneEntity__SuperElevationLaneEntityRule")
                {
                    if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                        targetObj.TargetSuperElevationLaneEntityHolder = holder;
                }
            }
        }
    }
}
