using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="CircleBy2ThroughPointsRule"/> instances.
    /// </summary>
    public class ECCircleBy2ThroughPointsRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_CircleBy2ThroughPointsRule = "CircleBy2ThroughPointsRule";

        /// <summary>
        /// Property names for the class and its sub-classes.
        /// </summary>
        private const string PROP_CircleBy2ThroughPointsRule_SideValue = "SideValue";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the CircleBy2ThroughPointsRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Abstract: no factory is passed, so instances come only from concrete
                    // subclasses, which inherit SideValue. The CircleRule parent is built first.
                    m_class = ModelLightweightClass.CreateAbstract<CircleBy2ThroughPointsRule>(CLASS_CircleBy2ThroughPointsRule, ECCircleRuleBinder.Class);

                    // Enable the extraction of data from the native object.
                    LightweightOptionType type = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);

                    // The index travels as propertyData; it must match a case in both option
                    // delegates, or the property reads null and ignores writes.
                    LightweightProperty prop = new LightweightProperty(PROP_CircleBy2ThroughPointsRule_SideValue, type, PropertyIndex.CircleSideValue);
                    m_class.Add(prop);
                }

                return m_class;
            }
        }

        /// <summary>
        /// EC Property indexes for this class.
        /// </summary>
        private enum PropertyIndex
        {
            /// <summary>
            /// Numbering starts at 1 here. Only consistency with the registration above matters.
            /// </summary>
            CircleSideValue = 1,
        }

        // Gets the requested property data from the circle rule.
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // An unrecognised index leaves the handle null.
            optionEntryHandle = null;
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.CircleSideValue:
                    optionEntryHandle = (instanceData as CircleBy2ThroughPointsRule).Side.OptionEntryHandle;
                    break;
            }
        }

        // Sets (replace) the requested property data in the circle rule.
        private static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, OptionEntryHandle value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.CircleSideValue:
                    (instanceData as CircleBy2ThroughPointsRule).Side = new OptionEntry<CircleRule.CircleSide>(value);
                    break;
            }
        }
    }
}
