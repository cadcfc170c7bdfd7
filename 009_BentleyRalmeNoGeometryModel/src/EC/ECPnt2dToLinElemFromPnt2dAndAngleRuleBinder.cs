using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Wire up lightweight delegates for accessing properties on <see cref="Pnt2dToLinElemFromPnt2dAndAngleRule"/> instances.
    /// </summary>
    public class ECPnt2dToLinElemFromPnt2dAndAngleRuleBinder
    {
        /// <summary>
        /// Class name for the schema.
        /// </summary>
        private const string CLASS_Pnt2dToLinElemFromPnt2dAndAngleRule = "Pnt2dToLinElemFromPnt2dAndAngleRule";

        /// <summary>
        /// Property names for the class and its sub-classes.
        /// </summary>
        private const string PROP_Pnt2dToLinElemFromPnt2dAndAngleRule_DistanceAlong = "DistanceAlong";

        /// <summary>
        /// Internal class variable.
        /// </summary>
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Gets the ModelLightweightClass object that represents the Pnt2dToLinElemFromPnt2dAndAngleRule in the EC schema.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Concrete class under the base 2D point horizontal rule. The parent is built
                    // first through its Class getter. Create is the factory for new instances.
                    m_class = ModelLightweightClass.Create<Pnt2dToLinElemFromPnt2dAndAngleRule>
                       (CLASS_Pnt2dToLinElemFromPnt2dAndAngleRule,
                        ECBasePnt2dHorizontalRuleBinder.Class,
                        Pnt2dToLinElemFromPnt2dAndAngleRule.Create);

                    // Enable the extraction of data from the native object.
                    LightweightDoubleType type = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);

                    // The index travels as propertyData and must match the comparison in both
                    // double delegates.
                    LightweightProperty prop = new LightweightProperty(PROP_Pnt2dToLinElemFromPnt2dAndAngleRule_DistanceAlong, type, PropertyIndex.DistanceAlong);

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
            /// Numbering starts at 1. Only agreement with the registration above matters.
            /// </summary>
            DistanceAlong = 1,
        }

        // Gets the requested double value.
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Any other index reads as 0.0, which cannot be told apart from a real zero distance.
            if ((PropertyIndex)propertyData == PropertyIndex.DistanceAlong)
                return (instanceData as Pnt2dToLinElemFromPnt2dAndAngleRule).DistanceAlong;

            return 0.0;
        }

        // Sets the requested double value.
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            // The value is stored as given, with no range check here; writes to other indexes are
            // ignored.
            if ((PropertyIndex)propertyData == PropertyIndex.DistanceAlong)
                (instanceData as Pnt2dToLinElemFromPnt2dAndAngleRule).DistanceAlong = value;
        }
    }
}
