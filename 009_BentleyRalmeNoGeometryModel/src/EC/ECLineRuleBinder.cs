using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="LineRule"/> instances.
    /// </summary>
    public class ECLineRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_LineRule = "LineRule";

        /// <summary>
        /// Property names for the class and its sub-classes.
        /// </summary>
        private const string PROP_LineRule_ReverseStatus = "ReverseStatus";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the LineRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // Built once on first access and then cached. The check takes no lock, so two
                // threads on first access may each build a class.
                if (m_class == null)
                {
                    // Abstract: no factory is passed, so LineRule instances are never created
                    // through this class; only concrete subclasses supply one. The base class is
                    // built first because its Class getter runs as an argument here.
                    m_class = ModelLightweightClass.CreateAbstract<LineRule>(CLASS_LineRule, ECBaseGeometricRuleBinder.Class);

                    // Enable the extraction of data from the native object.
                    LightweightInt32Type type = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);

                    // The PropertyIndex value is stored as propertyData and is the key the get and
                    // set delegates compare against.
                    LightweightProperty prop = new LightweightProperty(PROP_LineRule_ReverseStatus, type, PropertyIndex.ReverseStatus);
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
            ReverseStatus,
        }

        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Any index other than ReverseStatus reads as 0.
            if ((PropertyIndex)propertyData == PropertyIndex.ReverseStatus)
                return (int)(instanceData as LineRule).ReverseStatus;

            return 0;
        }

        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            // The integer is cast straight to ReverseStatusState with no range check, so a value
            // outside the enum is stored as given.
            if ((PropertyIndex)propertyData == PropertyIndex.ReverseStatus)
                (instanceData as LineRule).ReverseStatus = (LineRule.ReverseStatusState)value;
        }
    }
}
