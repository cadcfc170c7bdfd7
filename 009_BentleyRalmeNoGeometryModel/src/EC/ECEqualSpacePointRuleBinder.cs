/*
 * Exposes EqualSpacePointRule to the lightweight EC layer as a class derived from the
 * equal-spaced-point base class. It registers three properties: NoOfPoints as an integer, and
 * ElevationMode and RotationMode as options. The Class getter builds and caches the class on the
 * first read. After that the schema layer calls the delegates, which cast propertyData back to
 * PropertyIndex to choose the rule member. The layout follows the along-element binder, but the
 * enum is smaller, so its index values differ.
 */
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECEqualSpacePointRuleBinder
    {
        /// <summary>
        /// Here StartPoint is 1, so NoOfPoints is 3, ElevationMode 4 and RotationMode 5. These
        /// differ from the along-element binder's numbering, where ElevationMode is 7, so the two
        /// enums are not interchangeable.
        /// </summary>
        private enum PropertyIndex
        {
            StartPoint = 1, 
            EndPoint, 
            NoOfPoints, 
            ElevationMode, 
            RotationMode, 
            Rotation
        }

        //This must match the class name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string CLASS_EqualSpacePointRule = "EqualSpacePointRule";

        //This must match the property name in the "rsc/schema/geometricRules.ecschema.xml" file
        private const string PROP_EqualSpacePointRule_StartPoint = "StartPoint";
        private const string PROP_EqualSpacePointRule_EndPoint = "EndPoint";
        private const string PROP_EqualSpacePointRule_NoOfPoints = "NoOfPoints";
        private const string PROP_EqualSpacePointRule_ElevationMode = "ElevationMode";
        private const string PROP_EqualSpacePointRule_RotationMode = "RotationMode";
        private const string PROP_EqualSpacePointRule_Rotation = "Rotation";

        private static ModelLightweightClass m_class = null;
        public static ModelLightweightClass Class
        {
            get
            {
                // The class is created once and kept in the static field. The base binder's Class
                // is read first, as an argument, so the parent class is built before this one.
                if (null == m_class)
                {
                    m_class = ModelLightweightClass.Create<EqualSpacePointRule>(CLASS_EqualSpacePointRule, ECBaseEqualSpacedPointRuleBinder.Class, EqualSpacePointRule.Create);

                    LightweightInt32Type lightweightIntType = new LightweightInt32Type(GetIntDelegate, SetIntDelegate);
                    LightweightProperty prop = new LightweightProperty(PROP_EqualSpacePointRule_NoOfPoints, lightweightIntType, PropertyIndex.NoOfPoints);
                    m_class.Add(prop);

                    // One option type with one delegate pair serves both ElevationMode and
                    // RotationMode; the index attached to each property tells the delegates which
                    // one is meant.
                    LightweightOptionType lightweightOptionType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    // Props from EqualSpacedPointBase...
                    prop = new LightweightProperty(PROP_EqualSpacePointRule_ElevationMode, lightweightOptionType, PropertyIndex.ElevationMode);
                    m_class.Add(prop);
                    prop = new LightweightProperty(PROP_EqualSpacePointRule_RotationMode, lightweightOptionType, PropertyIndex.RotationMode);
                    m_class.Add(prop);
                }
                return m_class; 
            }
        }

        /// <summary>
        /// Returns NumberOfPoints.Value for NoOfPoints (3) and 0 for any other index.
        /// </summary>
        private static int GetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            int val = 0;
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.NoOfPoints:
                    {
                        EqualSpacePointRule rule = instanceData as EqualSpacePointRule;
                        val = rule.NumberOfPoints.Value;
                        break;
                    }
            }
            return val;
        }

        /// <summary>
        /// Assigns into the existing NumberOfPoints entry; other indices change nothing.
        /// </summary>
        private static void SetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.NoOfPoints:
                    {
                        EqualSpacePointRule rule = instanceData as EqualSpacePointRule;
                        rule.NumberOfPoints.Value = value;
                        break;
                    }
            }
        }

        /// <summary>
        /// Gives the handle of the ElevationMode (4) or RotationMode (5) entry. Any other index,
        /// for example 3, gives null, so the out parameter is assigned on every path.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.ElevationMode:
                    {
                        EqualSpacePointRule rule = instanceData as EqualSpacePointRule;
                        OptionEntry<EqualSpacePointRuleController.ElevationMode> option = rule.ElevationMode;
                        optionEntryHandle = option.OptionEntryHandle;
                        break;
                    }
                case PropertyIndex.RotationMode:
                    {
                        EqualSpacePointRule rule = instanceData as EqualSpacePointRule;
                        OptionEntry<EqualSpacePointRuleController.RotationMode> option = rule.RotationMode;
                        optionEntryHandle = option.OptionEntryHandle;
                        break;
                    }
                default:
                    {
                        optionEntryHandle = null;
                        break;
                    }
            }
        }

        /// <summary>
        /// Replaces the chosen option entry with a new OptionEntry built from the incoming handle;
        /// indices other than 4 and 5 are ignored.
        /// </summary>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            PropertyIndex propIndex = (PropertyIndex)propertyData;
            switch (propIndex)
            {
                case PropertyIndex.ElevationMode:
                    {
                        EqualSpacePointRule rule = instanceData as EqualSpacePointRule;
                        rule.ElevationMode = new OptionEntry<EqualSpacePointRuleController.ElevationMode>(value);
                        break;
                    }
                case PropertyIndex.RotationMode:
                    {
                        EqualSpacePointRule rule = instanceData as EqualSpacePointRule;
                        rule.RotationMode = new OptionEntry<EqualSpacePointRuleController.RotationMode>(value);
                        break;
                    }
            }
        }
    }
}
