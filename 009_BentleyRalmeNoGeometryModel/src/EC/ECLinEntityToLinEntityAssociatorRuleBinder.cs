/*
 * Registers the LinEntityToLinEntityAssociatorRule type as an EC lightweight class under the rule
 * associator base class, with one array property, IntersectionPoints, whose elements use the
 * intersection point binder's class. The array is not stored in the EC layer. Its count, clear and
 * remove-at operations are delegates that call straight into the rule object, so the rule's own
 * intersection point list is the only data behind the property.
 */
using System;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public sealed class ECLinEntityToLinEntityAssociatorRuleBinder
        {
        const String CLASS_LinEntityToLinEntityAssociatorRule = "LinEntityToLinEntityAssociatorRule";
        const String PROP_LinEntityToLinEntityAssociatorRule_IntersectionPoints = "IntersectionPoints";

        #region Class Dynamic Binding

        private static ModelLightweightClass m_class;

        /// <summary>
        /// The private constructor means the type is used only through its static members.
        /// </summary>
        private ECLinEntityToLinEntityAssociatorRuleBinder () { }

        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // register class with defining schema
                    m_class = ModelLightweightClass.Create<LinEntityToLinEntityAssociatorRule> (CLASS_LinEntityToLinEntityAssociatorRule,
                        Model.EC.ECRuleAssociatorBaseBinder.Class, true, () => LinEntityToLinEntityAssociatorRule.Create());

                    LightweightArrayType rad2dArray = new CivilLightweightArrayType (ECLinEntityToLinEntityAssociatorRuleIntersectionPointBinder.Class,
                        GetIntersectionPointsArrayCountDelegate,
                        IntersectionPointsArrayIsFixedSizeDelegate,
                        IntersectionPointsArrayRemoveAtDelegate,
                        IntersectionPointsArrayClearDelegate);

                    // The property data is the constant 0, and none of the array delegates below
                    // reads propertyData, so the value is never checked.
                    m_class.Add (new LightweightProperty (PROP_LinEntityToLinEntityAssociatorRule_IntersectionPoints, rad2dArray, 0));
                    }
                return m_class;
                }
            }

        /// <summary>
        /// A null instanceData casts to null and gives a count of 0. A non-null object of another
        /// type makes the hard cast throw InvalidCastException.
        /// </summary>
        private static int GetIntersectionPointsArrayCountDelegate (object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {

            LinEntityToLinEntityAssociatorRule val = (LinEntityToLinEntityAssociatorRule) instanceData;
            if (val != null)
                {
                return val.IntersectionPointCount;
                }
            return 0;
            }

        /// <summary>
        /// Always returns false, so the array is reported as variable length for every instance.
        /// </summary>
        private static bool IntersectionPointsArrayIsFixedSizeDelegate (object instanceData, object propertyData, int unused, IECPropertyValue propValue)
            {
            return false;
            }

        /// <summary>
        /// Empties the rule's intersection points, and does nothing when the instance data is null.
        /// </summary>
        private static void IntersectionPointsArrayClearDelegate (object instanceData, object propertyData, int unused, IECPropertyValue propVal)
            {
            LinEntityToLinEntityAssociatorRule val = (LinEntityToLinEntityAssociatorRule) instanceData;
            if (val != null)
                {
                val.ClearIntersectionPoints ();
                }
            }

        /// <summary>
        /// index is passed unchanged to RemoveIntersectionPoint, and no range check is made here.
        /// </summary>
        private static void IntersectionPointsArrayRemoveAtDelegate (object instanceData, object propertyData, int index, IECPropertyValue propVal)
            {
            LinEntityToLinEntityAssociatorRule val = (LinEntityToLinEntityAssociatorRule) instanceData;
            if (val != null)
            {
                val.RemoveIntersectionPoint(index);
            }

            }

        #endregion
        }

    }
