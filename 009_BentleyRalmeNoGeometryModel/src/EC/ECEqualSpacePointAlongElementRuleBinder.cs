/*
 * Maps the EqualSpacePointAlongElementRule type onto a lightweight EC class so its settings can be
 * read and written as schema properties. The Class getter builds the class once on top of the
 * equal-spaced-point base class. It registers the point count as an integer, four choices as
 * options and a cardinal-point flag as a boolean. Each registered property carries a PropertyIndex
 * value, and the typed get and set delegates cast propertyData back to that enum and switch on it
 * to reach the matching member of the rule. One option type serves all four option properties, so
 * the index alone tells them apart.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECEqualSpacePointAlongElementRuleBinder
    {
        /// <summary>
        /// Values count up from 1: StartPoint is 1, so NoOfPoints is 3, SpacingOption 6,
        /// ElevationMode 7, RotationMode 8, StartMethod 10 and CardinalPoint 11. In this class they
        /// serve only as keys between the property registrations and the delegates' switches.
        /// </summary>
        private enum PropertyIndex
        {
            StartPoint = 1, 
            EndPoint, 
            NoOfPoints, 
            Interval, 
            Offset, 
            SpacingOption,
            ElevationMode,
            RotationMode,
            Rotation,
            StartMethod,
            CardinalPoint
        }

        //This must match the class name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string CLASS_EqualSpacePointAlongElementRule = "EqualSpacePointAlongElementRule";

        //This must match the property name in the "rsc/schema/geometricRules.ecschema.xml" file

        // Props from EqualSpacedPointBase...
        private const string PROP_EqualSpacePointAlongElementRule_StartPoint = "StartPoint";
        private const string PROP_EqualSpacePointAlongElementRule_EndPoint = "EndPoint";
        private const string PROP_EqualSpacePointAlongElementRule_NoOfPoints = "NoOfPoints";
        private const string PROP_EqualSpacePointAlongElementRule_Interval = "Interval";
        private const string PROP_EqualSpacePointAlongElementRule_Offset = "Offset";
        private const string PROP_EqualSpacePointAlongElementRule_SpacingOption = "SpacingOption";

        // Props from EqualSpacedPointBase...
        private const string PROP_EqualSpacePointAlongElementRule_ElevationMode = "ElevationMode"; 
        private const string PROP_EqualSpacePointAlongElementRule_RotationMode = "RotationMode"; 
        private const string PROP_EqualSpacePointAlongElementRule_Rotation = "Rotation"; 

        private const string PROP_EqualSpacePointAlongElementRule_StartMethod = "StartMethod";
        private const string PROP_EqualSpacePointAlongElementRule_CardinalPoint = "CardinalPoint";

        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
        {
            get
            {
                // The first read builds the class and stores it. The base binder's Class is read
                // as an argument, so that parent class is built before this one derives from it.
                if (null == m_class)
                {
                    m_class = ModelLightweightClass.Create<EqualSpacePointAlongElementRule>(CLASS_EqualSpacePointAlongElementRule, 
                                                                                            ECBaseEqualSpacedPointRuleBinder.Class, 
                                                                                            EqualSpacePointAlongElementRule.Create);

                    // NoOfPoints is the only integer property; GetIntDelegate and SetIntDelegate
                    // read and write it through the rule's NumberOfPoints.Value.
                    LightweightInt32Type lightweightIntType = new LightweightInt32Type(GetIntDelegate, SetIntDelegate);
                    LightweightProperty prop = new LightweightProperty(PROP_EqualSpacePointAlongElementRule_NoOfPoints, lightweightIntType, PropertyIndex.NoOfPoints);
                    m_class.Add(prop);

                    // This single option type, with one get/set delegate pair, is shared by
                    // SpacingOption, StartMethod, ElevationMode and RotationMode below. The
                    // PropertyIndex attached to each property decides which rule member the
                    // delegates touch.
                    LightweightOptionType lightweightOptionType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    prop = new LightweightProperty(PROP_EqualSpacePointAlongElementRule_SpacingOption, lightweightOptionType, PropertyIndex.SpacingOption);
                    m_class.Add(prop);

                    prop = new LightweightProperty(PROP_EqualSpacePointAlongElementRule_StartMethod, lightweightOptionType, PropertyIndex.StartMethod);
                    m_class.Add(prop);

                    // Props from EqualSpacedPointBase...
                    prop = new LightweightProperty(PROP_EqualSpacePointAlongElementRule_ElevationMode, lightweightOptionType, PropertyIndex.ElevationMode);
                    m_class.Add(prop);
                    prop = new LightweightProperty(PROP_EqualSpacePointAlongElementRule_RotationMode, lightweightOptionType, PropertyIndex.RotationMode);
                    m_class.Add(prop);
                    // CardinalPoint is exposed as a boolean through its own delegate pair, backed
                    // by rule.CardinalPoint.Value.
                    LightweightBooleanType lightweightBooleanType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                    prop = new LightweightProperty(PROP_EqualSpacePointAlongElementRule_CardinalPoint, lightweightBooleanType, PropertyIndex.CardinalPoint);
                    m_class.Add(prop);
                }
                return m_class; 
            }
        }

        /// <summary>
        /// Returns the rule's point count for NoOfPoints. For any other index the switch matches
        /// nothing and 0 is returned; for example, propertyData 7 (ElevationMode) gives 0.
        /// </summary>
        private static int GetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            int val = 0;
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.NoOfPoints:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        val = rule.NumberOfPoints.Value;
                        break;
                    }
            }
            return val;
        }

        /// <summary>
        /// Writes through NumberOfPoints.Value on the existing entry rather than replacing the
        /// entry, unlike the option setter. Other indices leave the rule unchanged.
        /// </summary>
        private static void SetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.NoOfPoints:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        rule.NumberOfPoints.Value = value;
                        break;
                    }
            }
        }

        /// <summary>
        /// Hands back the rule's StartPoint entry through the out parameter. The entry starts as
        /// null and stays null when instanceData is not an EqualSpacePointAlongElementRule or the
        /// index is not StartPoint, so callers must handle a null entry.
        /// </summary>
        private static void GetStartPointDelegate(out PointEntry entry, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
            entry = null;
            if (null != rule)
            {
                PropertyIndex propIndex = (PropertyIndex)propertyData;
                switch (propIndex)
                {
                    case PropertyIndex.StartPoint:
                        {
                            entry = rule.StartPoint;
                            break;
                        }
                }
            }
            return;
        }

        /// <summary>
        /// Passes the new point to the rule's SetStartPoint method rather than assigning a
        /// property; any index other than StartPoint does nothing.
        /// </summary>
        private static void SetStartPointDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, PointEntry value)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.StartPoint:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        rule.SetStartPoint(value);
                        break;
                    }
            }
        }

        /// <summary>
        /// Unlike the start-point getter, this returns the entry directly, and it returns null for
        /// any index other than EndPoint.
        /// </summary>
        private static PointEntry GetEndPointDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            PointEntry val = null;
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.EndPoint:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        val = rule.EndPoint;
                        break;
                    }
            }
            return val;
        }

        /// <summary>
        /// Sends the value through rule.SetEndPoint; only the EndPoint index has any effect.
        /// </summary>
        private static void SetEndPointDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, PointEntry value)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.EndPoint:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        rule.SetEndPoint(value);
                        break;
                    }
            }
        }

        /// <summary>
        /// Returns the handle of the option entry that matches the index: Spacing for 6,
        /// ElevationMode for 7, RotationMode for 8 and StartMethod for 10. Any other index, such as
        /// 11 (CardinalPoint), falls to the default case and gives a null handle.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.SpacingOption:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        OptionEntry<EqualSpacePointAlongElementSpacingOption> option = rule.Spacing;
                        optionEntryHandle = option.OptionEntryHandle;
                        break;
                    }
                case PropertyIndex.StartMethod:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        // StartMethod, ElevationMode and RotationMode use option types nested in
                        // EqualSpacePointRuleController, while Spacing uses
                        // EqualSpacePointAlongElementSpacingOption.
                        OptionEntry<EqualSpacePointRuleController.StartMethod> option = rule.StartMethod;
                        optionEntryHandle = option.OptionEntryHandle;
                        break;
                    }

                // Props from EqualSpacedPointBase...
                case PropertyIndex.ElevationMode:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        OptionEntry<EqualSpacePointRuleController.ElevationMode> option = rule.ElevationMode;
                        optionEntryHandle = option.OptionEntryHandle;
                        break;
                    }
                case PropertyIndex.RotationMode:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        OptionEntry<EqualSpacePointRuleController.RotationMode> option = rule.RotationMode;
                        optionEntryHandle = option.OptionEntryHandle;
                        break;
                    }
                // The out parameter must be assigned on every path, so unmatched indices set it to
                // null.
                default:
                    {
                        optionEntryHandle = null;
                        break;
                    }
            }
        }

        /// <summary>
        /// Each case wraps the incoming handle in a new OptionEntry of that member's option type
        /// and assigns it, replacing the rule's entry. Indices with no case, such as NoOfPoints,
        /// are ignored without notice.
        /// </summary>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.SpacingOption:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        rule.Spacing = new OptionEntry<EqualSpacePointAlongElementSpacingOption>(value);
                        break;
                    }
                case PropertyIndex.StartMethod:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        rule.StartMethod = new OptionEntry<EqualSpacePointRuleController.StartMethod>(value);
                        break;
                    }

                // Props from EqualSpacedPointBase...
                case PropertyIndex.ElevationMode:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        rule.ElevationMode = new OptionEntry<EqualSpacePointRuleController.ElevationMode>(value);
                        break;
                    }
                case PropertyIndex.RotationMode:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        rule.RotationMode = new OptionEntry<EqualSpacePointRuleController.RotationMode>(value);
                        break;
                    }
            }
        }

        /// <summary>
        /// Reads the cardinal-point flag; any index other than CardinalPoint returns false.
        /// </summary>
        private static bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            bool val = false;
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.CardinalPoint:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        val = rule.CardinalPoint.Value;
                        break;
                    }
            }
            return val;
        }

        /// <summary>
        /// Sets CardinalPoint.Value on the existing entry; other indices are ignored.
        /// </summary>
        private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.CardinalPoint:
                    {
                        EqualSpacePointAlongElementRule rule = instanceData as EqualSpacePointAlongElementRule;
                        rule.CardinalPoint.Value = value;
                        break;
                    }
            }
        }
    }
}
